Imports System.IO
Imports JWT
Imports JWT.Algorithms
Imports JWT.Builder
Imports JWT.Serializers
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp
Imports Integracao.OiMenu

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Polls new orders, posts their items locally and prints them. On a fresh poll it then
    ''' processes events and pushes local table changes. Passing ArqJSon replays saved order text
    ''' instead: there is no network fetch, no acknowledgement and no sync.
    ''' </summary>
    Public Function ProcuraPedidosPendentesOiMenu(Optional ArqJSon As String = "") As Object

        ' The steps run in a fixed order inside one Try: orders first, then, on a fresh poll only,
        ' events, then table closings, cancelled items, item pushes and table transfers. No
        ' statement assigns the function's result, so it returns Nothing on every path. Callers
        ' see the outcome only through the two grids, the operational log and the rows written by
        ' the helper classes.
        Try
            ' Starting from a fresh Pedido instead of Nothing means a poll with a status outside
            ' 200 to 205 still reaches the check below with an object. Only that object's success
            ' field then decides whether the order loop runs.
            Dim retPedido As New Pedido
            ' Events follow the same pattern. A failed events call leaves this fresh instance, and
            ' its success field gates the event loop.
            Dim retEventos As New eventos
            ' On a replay msgJson starts as the saved file contents and is cut to its first line.
            ' On a poll it becomes the raw response body. That text is what gets appended to each
            ' order's dump file.
            Dim msgJson As String = ArqJSon
            ' Replay mode depends only on whether ArqJSon has non-blank text, and the same test
            ' recurs throughout the method. A string of spaces therefore runs as a fresh poll,
            ' with network calls and acknowledgements.
            If msgJson.Trim.Length > 0 Then
                ' Only the text before the first CRLF is parsed. That is the first dump appended
                ' to the order file, so later dumps in the same file are ignored.
                msgJson = mId(msgJson, 1, msgJson.IndexOf(vbCrLf))
                ' If the line parses to Nothing, the Is Nothing check below skips the whole order
                ' loop. Text that is not valid JSON for Pedido makes Newtonsoft throw, and the
                ' Catch at the end ends the pass before events and sync run.
                retPedido = JsonConvert.DeserializeObject(Of Pedido)(msgJson)
            Else
                Dim client As RestClient
                If VOiMenuIPPorta.Trim.Length > 0 Then
                    ' When VOiMenuIPPorta is set, it replaces the default host for every call in
                    ' this method. The order endpoints pass the token in the query string, while
                    ' events, tables and items send it as a Bearer header.
                    client = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/orders?token=" & VOiMenuToken)
                Else
                    client = New RestClient("https://developers.oimenu.com.br/api/v1/orders?token=" & VOiMenuToken)
                End If
                ' The GET carries no header. The token travels only in the URL built above.
                Dim request = New RestRequest(Method.GET)
                ' RestSharp's Execute reports transport failures in the response instead of
                ' throwing, with a status code of 0. So an unreachable host also falls outside the
                ' success range below and leaves retPedido as the empty instance.
                Dim response As IRestResponse = client.Execute(request)
                ' Only status codes 200 to 205 are read as success. Anything else leaves retPedido
                ' as the empty instance built above.
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    ' A body with a status in range that cannot be read as Pedido throws here. The
                    ' Catch then ends the pass, so events and table sync do not run either.
                    retPedido = (JsonConvert.DeserializeObject(Of Pedido)(response.Content))
                End If
                ' The body is kept even when the status is outside the range. It is only written
                ' to disk inside the order loop, and that loop needs a parsed success.
                msgJson = response.Content
            End If
            If Not retPedido Is Nothing AndAlso retPedido.success Then
                ' The loop depends on count, not on how many entries data holds. A count of zero
                ' skips every entry, even if data has some.
                If mCint(retPedido.count) > 0 Then
                    Dim lstTermin1 As New List(Of Termin1)
                    ' insTermin1 lives across all orders of the poll and is set to 0 right before
                    ' each insert. So the value tested after InsereTermin1 always comes from that
                    ' one call.
                    Dim insTermin1 As Long = 0
                    ' Each order follows exactly one of four paths: taken and inserted,
                    ' acknowledged with an unknown table or card, acknowledged as having no table,
                    ' or acknowledged as already processed. An accepted order whose items list is
                    ' Nothing makes the inner For Each throw, which ends the pass for all later
                    ' orders too.
                    For Each itens In retPedido.data

                        ' While CheckBox1 is checked, orders are neither inserted nor marked
                        ' received.
                        If Not CheckBox1.Checked Then
                            ' eventoid only names the dump file. Everywhere else the same id is
                            ' read through itens.id.
                            Dim eventoid As String = itens.id
                            ' On a replay, ExcluiTermin1 is called with the order id before the
                            ' items are inserted again.
                            If mCint(itens.table) > 0 And ArqJSon.Trim.Length > 0 Then
                                Dim clsTerm As New Termin1
                                clsTerm.ExcluiTermin1(itens.id)
                            End If
                            ' An order is only taken when it has a table or a card number above
                            ' zero.
                            Dim IntegraPedido As Boolean = mCint(itens.table) > 0 Or mCint(itens.card) > 0
                            ' These four values go to PedidoJaProcessado. The last Else rebuilds
                            ' the same set before calling it a second time for the same order.
                            Dim IdPedido As String = itens.id
                            Dim AppDelivery = "E" 'Integração OiMenu
                            Dim PastaLeitura = ""
                            Dim RetIFood As IFood = Nothing
                            ' A fresh poll skips orders PedidoJaProcessado reports as done, but a
                            ' replay always re-posts them. The IFood row written further down
                            ' carries the same AppDelivery "E" and order id that are passed here.
                            If IntegraPedido And (Not PedidoJaProcessado(IdPedido, AppDelivery, PastaLeitura, RetIFood) Or ArqJSon.Trim.Length > 0) Then
                                Dim clsCart As New Cartao
                                ' With both table and card present, the tag picks card ("C") or
                                ' table ("T" or blank). Any other tag value matches no branch, and
                                ' clsCart stays the freshly built instance.
                                If mCint(itens.table) > 0 And mCint(itens.card) > 0 And VTagJsonIdentificaMesaOuComanda.Trim = "C" Then
                                    ' Example: table 12, card 40 and tag "C" look up 40. The same
                                    ' order with tag "T" or a blank tag looks up 12.
                                    clsCart = clsCart.RetornaCartao(itens.card)
                                ElseIf mCint(itens.table) > 0 And mCint(itens.card) > 0 And (VTagJsonIdentificaMesaOuComanda.Trim = "T" Or VTagJsonIdentificaMesaOuComanda.Trim = "") Then
                                    clsCart = clsCart.RetornaCartao(itens.table)
                                ElseIf mCint(itens.table) > 0 And mCint(itens.card) = 0 Then
                                    ' When only one of the two numbers is above zero, that one is
                                    ' looked up and the tag is not consulted.
                                    clsCart = clsCart.RetornaCartao(itens.table)
                                ElseIf mCint(itens.table) = 0 And mCint(itens.card) > 0 Then
                                    clsCart = clsCart.RetornaCartao(itens.card)
                                End If
                                ' An empty CARTAO means the table or card number was not found.
                                ' Even then the order is marked received and an IFood row is
                                ' written, the same as on success.
                                If clsCart.CARTAO.Length > 0 Then
                                    ' The letter counter restarts at "A" for every order, so
                                    ' grouping letters never carry over between orders. Example:
                                    ' after three groups close within one order, the next item
                                    ' gets "D".
                                    Dim auxAgrupIngrediente As Integer = Asc("A")
                                    ' Running sum of quantities under the current letter. It is
                                    ' cleared each time a group closes.
                                    Dim totalAgrupIngrediente As Double = 0
                                    ' Set when any item insert returns 0. One failed item marks
                                    ' the whole order as failed and stops the received
                                    ' acknowledgement, but the rows already inserted stay and are
                                    ' still sent to the kitchen.
                                    Dim GravaNaMesaIngrediente As Boolean = False
                                    ' The raw response is saved only on a fresh poll, under
                                    ' StartupPath\OiMenu with the order id as the file name.
                                    If ArqJSon.Trim.Length = 0 Then
                                        ' The folder is created by the first order that needs it.
                                        ' CreateDirectory throws on failure rather than returning,
                                        ' and that exception would end the pass.
                                        If Not Directory.Exists(Application.StartupPath & "\OiMenu") Then
                                            Directory.CreateDirectory(Application.StartupPath & "\OiMenu")
                                        End If
                                        If Directory.Exists(Application.StartupPath & "\OiMenu") Then
                                            ' The whole orders response is appended, not just this
                                            ' order, so a file named after one order id holds
                                            ' every order of that poll. Replaying it processes all
                                            ' of them. Only the first line is read back, and
                                            ' WriteLine ends each dump with CRLF.
                                            Using writer As New IO.StreamWriter(Application.StartupPath & "\OiMenu\" & eventoid.Trim & ".Json", True)
                                                writer.WriteLine(msgJson)
                                                writer.Close()
                                            End Using
                                        End If

                                    End If
                                    ' InsertLctos stays empty when no item of the order was
                                    ' inserted, and that is what keeps the kitchen print from
                                    ' running.
                                    Dim InsertLctos As String = ""
                                    For Each produtos In itens.items
                                        ' Items with an empty id, a code with no number above
                                        ' zero, or a quantity of zero or less are skipped
                                        ' silently.
                                        If produtos.id.Length > 0 And (mCint(RetornaSomenteNumero(produtos.code))) > 0 And mCdec(RetornaValorFormatado(produtos.quantity)) > 0 Then
                                            Dim ProdOnline As New ProdutoTaltatix
                                            ' The product is looked up with the same
                                            ' RetornaSomenteNumero value that passed the filter
                                            ' above, together with the service's name and price.
                                            ' The outcome is read back from ProdOnline's own
                                            ' fields, CODIGO first.
                                            ProdOnline.RetornaProduto(RetornaSomenteNumero(produtos.code), 1, mCstr(produtos.name), mCdec(RetornaValorFormatado(produtos.price)), "", ProdOnline, True, False)
                                            ' Items whose CODIGO is still zero after the lookup
                                            ' are dropped without setting GravaNaMesaIngrediente,
                                            ' so they do not count as failures.
                                            If Val(mCint(ProdOnline.CODIGO)) > 0 Then
                                                ' OBS is rebuilt for each item from its notes first
                                                ' and then its options, so notes always come before
                                                ' options in the text.
                                                Dim OBS As String = ""
                                                ' VlAdicional is the options total as the service
                                                ' sends it for the line. It is not multiplied by the
                                                ' item's quantity here.
                                                Dim VlAdicional As Double = 0
                                                ' When notes or options are Nothing, that part
                                                ' simply adds nothing to OBS or VlAdicional.
                                                If Not produtos.notes Is Nothing Then
                                                    For ax = 0 To produtos.notes.Count - 1
                                                        ' Each note and option is prefixed with "\", so OBS
                                                        ' starts with the separator. Example: note "sem
                                                        ' gelo" and option 2 x "bacon" give "\sem gelo\2
                                                        ' bacon".
                                                        OBS &= "\" & produtos.notes(ax).ToString
                                                    Next
                                                End If
                                                If Not produtos.options Is Nothing Then
                                                    For Each Adicional In produtos.options
                                                        ' Options with an empty name are left out of both
                                                        ' the text and the options total, even when they
                                                        ' carry a price.
                                                        If Adicional.name.Length > 0 Then
                                                            OBS = OBS & "\" & mCdec(RetornaValorFormatado(Adicional.quantity)).ToString.Trim & " " & mCstr(Adicional.name)
                                                            ' The options total is price times quantity per
                                                            ' option. Example: an option at 3.00 with quantity 2
                                                            ' adds 6.00.
                                                            VlAdicional = VlAdicional + (mCdec(RetornaValorFormatado(Adicional.price)) * mCdec(RetornaValorFormatado(Adicional.quantity)))
                                                        End If
                                                    Next
                                                End If
                                                ' Each accepted item gets its own Termin1 row.
                                                ' Nothing here merges two items with the same
                                                ' product code.
                                                Dim termin As New Termin1
                                                ' Every row created from an order gets "I" here.
                                                termin.aplicacao = "I"
                                                termin.BARRA = ProdOnline.BARRA
                                                termin.CANCELA = ""
                                                ' Later sync code reads the table number back from
                                                ' the first four characters of Cartao or
                                                ' CartaoOrigem. So the card or table number here has
                                                ' to fill exactly those four characters, ahead of
                                                ' the padded SEQUENCIA.
                                                termin.CARTAO = clsCart.CARTAO & ColocaEspaco(clsCart.SEQUENCIA.ToString.Trim, 4)
                                                ' DEPENDE is assigned again from card a few lines
                                                ' down, so after both steps it holds mCint of the
                                                ' card. Example: table 12 with card 40 ends with 40,
                                                ' and table 12 with no card ends with 0.
                                                If mCint(itens.table) > 0 And mCint(itens.card) > 0 Then
                                                    termin.DEPENDE = itens.table
                                                End If
                                                ' The store code comes from the looked-up card or
                                                ' table record, not from the product.
                                                termin.CODLOJA = clsCart.CODLOJA
                                                ' Commission is "S" only when both the card record
                                                ' and the product carry "S". Example: card "S" with
                                                ' product "N" gives "N".
                                                If clsCart.COMISSAO = "S" And ProdOnline.COMISSAO = "S" Then
                                                    termin.COMISSAO = "S"
                                                Else
                                                    termin.COMISSAO = "N"
                                                End If
                                                ' The three kitchen flags here and the three printer
                                                ' fields below are copied from the product as a set.
                                                ' They stay paired as COZINHA with IMPRESSO, COZINHE
                                                ' with IMPRESSE and COZINHI with IMPRESSI.
                                                termin.COZA = ProdOnline.COZINHA
                                                termin.COZB = ProdOnline.COZINHE
                                                termin.COZC = ProdOnline.COZINHI
                                                termin.DEPART = ProdOnline.DEPART
                                                termin.DEPENDE = mCint(itens.card)
                                                termin.FINALIDADE = ProdOnline.FINALIDADE
                                                termin.FISCAL = ProdOnline.FISCAL
                                                ' Operador here and NomeOperador below are the
                                                ' form's current operator values, so every row of
                                                ' the poll gets the same ones.
                                                termin.FUNCIONAR = Operador
                                                ' Keeps hours and minutes of TimeString, for example
                                                ' 14:05.
                                                termin.HORA = Mid(TimeString, 1, 5)
                                                termin.IMPRA = ProdOnline.IMPRESSO
                                                termin.IMPRB = ProdOnline.IMPRESSE
                                                termin.IMPRC = ProdOnline.IMPRESSI
                                                ' Each print flag is "X" only when the product goes
                                                ' to that kitchen and has a printer set for it;
                                                ' otherwise it is "N". Example: COZINHA "S" with an
                                                ' empty IMPRESSO gives "N".
                                                termin.IMPRESSO = IIf(ProdOnline.COZINHA = "S" And ProdOnline.IMPRESSO.Length > 0, "X", "N")
                                                termin.IMPRESSE = IIf(ProdOnline.COZINHE = "S" And ProdOnline.IMPRESSE.Length > 0, "X", "N")
                                                termin.IMPRESSI = IIf(ProdOnline.COZINHI = "S" And ProdOnline.IMPRESSI.Length > 0, "X", "N")
                                                termin.MAIOR = ProdOnline.Maior
                                                ' MESA takes the bare CARTAO, while the CARTAO field
                                                ' above also has the padded SEQUENCIA appended.
                                                termin.MESA = clsCart.CARTAO
                                                termin.NOMEPROD = mCstr(produtos.name)
                                                termin.NOMEVENDED = NomeOperador
                                                ' Every new row starts with print count "0".
                                                termin.NroImpressao = "0"
                                                termin.OBS = OBS
                                                termin.PROD = ProdOnline.CODIGO
                                                ' This is the same conversion as in the item filter,
                                                ' so QUANT here is always above zero.
                                                termin.QUANT = mCdec(RetornaValorFormatado(produtos.quantity))
                                                termin.TIPO = "C"
                                                termin.USOIMP1 = "P"
                                                termin.USOIMP2 = "P"
                                                termin.VALOBS = VlAdicional
                                                ' VALOR is a unit price, so the options total is
                                                ' spread across the quantity only when it is above
                                                ' 1. Example: price 20, options 6, quantity 3 gives
                                                ' 22; quantity 1 gives 26; quantity 0.5 also gives
                                                ' 26, since the whole options total is added. VALOBS
                                                ' keeps the undivided total.
                                                If termin.QUANT > 1 Then
                                                    termin.VALOR = mCdec(RetornaValorFormatado(produtos.price)) + (VlAdicional / termin.QUANT)
                                                Else
                                                    termin.VALOR = mCdec(RetornaValorFormatado(produtos.price)) + VlAdicional
                                                End If
                                                ' VALORREAL starts equal to VALOR, including the
                                                ' spread share of the options, and DESCONTO is left
                                                ' blank.
                                                termin.VALORREAL = termin.VALOR
                                                termin.DESCONTO = ""
                                                ' Every row created from an order is written with
                                                ' "S" here.
                                                termin.TransferidoAPIOiMenu = "S"
                                                ' DATAC uses the current culture's short date and
                                                ' short time. It is read from the clock separately
                                                ' from HORA, so the two can fall on either side of a
                                                ' minute boundary.
                                                termin.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                ' Filling IdLanctoAppIntegracao with the service's
                                                ' item id ties this row to an item that already
                                                ' exists there. The insert-item sync below POSTs
                                                ' rows only while this id is empty, and sends a PUT
                                                ' once it is filled.
                                                termin.IdAppIntegracaoMesaOiMenu = itens.id.Trim
                                                termin.IdLanctoAppIntegracao = produtos.id.Trim
                                                totalAgrupIngrediente = totalAgrupIngrediente + termin.QUANT
                                                ' The letter is taken before the total is tested. So
                                                ' the item that completes a group still gets that
                                                ' group's letter, and only the next item starts the
                                                ' new one.
                                                termin.INDICEAGRU = Chr(auxAgrupIngrediente)
                                                ' Fractional portions share one grouping letter
                                                ' until their quantities add up to at least 0.96;
                                                ' the 0.04 margin lets thirds count as whole.
                                                ' Example: 0.5 + 0.5 = 1.0 puts both items under "A"
                                                ' and the next item under "B"; 0.33 three times
                                                ' gives 0.99, so all three are "A"; a single item of
                                                ' 1 gets a letter of its own.
                                                If totalAgrupIngrediente >= (1 - 0.04) Then
                                                    ' The total resets to 0 instead of carrying the
                                                    ' excess. Example: two items of 0.7 both get "A",
                                                    ' because 0.7 alone stays below 0.96. Their sum of
                                                    ' 1.4 closes the group, the extra 0.44 is dropped,
                                                    ' and the next item starts "B" from zero.
                                                    auxAgrupIngrediente += 1
                                                    totalAgrupIngrediente = 0
                                                End If
                                                insTermin1 = 0
                                                ' InsereTermin1 returns the new row id, and 0 means
                                                ' the insert failed. Ids are collected as "12,13,14"
                                                ' for the kitchen print.
                                                insTermin1 = termin.InsereTermin1(termin, Nothing, False)
                                                If insTermin1 = 0 Then
                                                    ' A failed insert does not stop the loop; the
                                                    ' remaining items of the same order are still tried.
                                                    GravaNaMesaIngrediente = True
                                                Else
                                                    ' Ids are joined in insert order. The first id is
                                                    ' taken as is, and each later one gets a comma in
                                                    ' front.
                                                    If InsertLctos.Trim.Length > 0 Then
                                                        InsertLctos &= "," & insTermin1.ToString.Trim
                                                    Else
                                                        InsertLctos = insTermin1.ToString.Trim
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' The order is logged as accepted even when some or all of its
                                    ' items failed to insert.
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Pedido", " ", itens.id, "Mesa/Comanda", "", mCstr(itens.card).Trim, "Pedido Aceito", "", mCstr(itens.id).Trim(), "", "", "", "", "", "", "")
                                    ' The kitchen print runs only when at least one row was
                                    ' inserted.
                                    If InsertLctos.Trim.Length > 0 Then
                                        Dim termin As New Termin1
                                        ' One print call per order, made after all items, covers
                                        ' every row that the order inserted.
                                        termin.ImprimeProdutosCozinha(InsertLctos)
                                    End If

                                    ' Only a fresh poll with every item inserted sends "received"
                                    ' to the service. A replay never calls the service, and failed
                                    ' inserts leave the order unacknowledged there.
                                    If Not GravaNaMesaIngrediente And ArqJSon.Trim.Length = 0 Then
                                        ' retColeta only serves to check that the reply body
                                        ' parses; none of its fields are read.
                                        Dim retColeta As New RetornoPadrao
                                        Dim client As RestClient
                                        If VOiMenuIPPorta.Trim.Length > 0 Then
                                            client = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                        Else
                                            client = New RestClient("https://developers.oimenu.com.br/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                        End If
                                        ' The received PUT carries no body. The order id is in the
                                        ' path and the token in the query string.
                                        Dim request = New RestRequest(Method.PUT)
                                        Dim response As IRestResponse = client.Execute(request)
                                        ' The grid row is added only when the received call
                                        ' returns a status in range and a body that can be parsed.
                                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                            ' A reply body in range that cannot be read as
                                            ' RetornoPadrao throws here, after the items were
                                            ' already inserted and printed. The Catch then ends
                                            ' the pass before the IFood row below is written.
                                            retColeta = JsonConvert.DeserializeObject(Of RetornoPadrao)(response.Content)
                                            If Not retColeta Is Nothing Then
                                                ' The success row shows the inserted id list, the
                                                ' card or table number, and the order id in two
                                                ' columns.
                                                DataGridView1.Rows.Add(False, "OiMenu", "Integrado", InsertLctos, "OK", " ", " ", "OK", clsCart.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.id, " ", itens.id, False, "T")
                                                ' Moving CurrentCell to the new row scrolls the grid
                                                ' to it, and Refresh repaints the form while the
                                                ' loop is still running. Every grid row added in
                                                ' this method is followed by the same pair of steps.
                                                DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Refresh()
                                            End If
                                        End If
                                    ElseIf Not GravaNaMesaIngrediente And ArqJSon.Trim.Length > 0 Then
                                        ' A replay shows "Integração Manual" in the column where a
                                        ' fresh poll shows the order id.
                                        DataGridView1.Rows.Add(False, "OiMenu", "Integrado", InsertLctos, "OK", " ", " ", "OK", clsCart.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.id, " ", "Integração Manual", False, "T")
                                        DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Refresh()
                                    ElseIf GravaNaMesaIngrediente And ArqJSon.Trim.Length = 0 Then
                                        ' Failed rows show 0 where a success row shows the id
                                        ' list.
                                        DataGridView1.Rows.Add(False, "OiMenu", "Não Integrado", 0, "Falha", " ", " ", "OK", clsCart.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.id, "Não inseriu o Lançamento na Mesa", "", False, " ")
                                        DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Refresh()
                                    ElseIf GravaNaMesaIngrediente And ArqJSon.Trim.Length > 0 Then
                                        DataGridView1.Rows.Add(False, "OiMenu", "Não Integrado", 0, "Falha", " ", " ", "OK", clsCart.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.id, "Não inseriu o Lançamento na Mesa", "Integração Manual", False, " ")
                                        DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Refresh()
                                    End If
                                    ' This row is written for every registered table or card, even
                                    ' when inserts failed or the received call did not succeed,
                                    ' and again on each replay.
                                    Dim auxIFood As New IFood
                                    auxIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                    auxIFood.Motivo = ""
                                    ' NumEntrega takes the table text even for an order identified
                                    ' by card.
                                    auxIFood.NumEntrega = itens.table.Trim
                                    auxIFood.PastaLeitura = ""
                                    auxIFood.Situacao = "T"
                                    auxIFood.IdEntrega = 0
                                    auxIFood.AppDelivery = "E"
                                    ' IdDelivery and Code both get the order id.
                                    auxIFood.IdDelivery = itens.id
                                    auxIFood.Code = itens.id
                                    auxIFood.TipoLcto = "T"
                                    ' InsereIFood receives the same instance it is called on.
                                    auxIFood.InsereIFood(auxIFood)
                                Else
                                    ' An order whose table or card was not found is still
                                    ' acknowledged to the service, although nothing was inserted.
                                    ' The grid row and the log entry are added only when that call
                                    ' succeeds. This branch has no ArqJSon test, so the PUT is
                                    ' also sent on a replay.
                                    Dim client As RestClient
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        client = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                    Else
                                        client = New RestClient("https://developers.oimenu.com.br/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                    End If
                                    Dim request = New RestRequest(Method.PUT)
                                    Dim response As IRestResponse = client.Execute(request)
                                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                        DataGridView1.Rows.Add(False, "OiMenu", "Falha", "Mesa " & clsCart.CARTAO & " Não Cadastrada no Taltatix", 0, "Erro", " ", "Erro", clsCart.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.id, " ", " ", False, " ")
                                        DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Refresh()
                                        InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Pedido", " ", itens.id, "Mesa/Comanda", "", mCstr(itens.card).Trim, "Falha", "", "Mesa " & clsCart.CARTAO & " Não Cadastrada no Taltatix", "", "", "", "", "", "", "")
                                    End If
                                    ' The IFood row is written whether or not the acknowledgement
                                    ' succeeded.
                                    Dim auxIFood As New IFood
                                    auxIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                    auxIFood.Motivo = ""
                                    auxIFood.NumEntrega = itens.table.Trim
                                    auxIFood.PastaLeitura = ""
                                    auxIFood.Situacao = "T"
                                    auxIFood.IdEntrega = 0
                                    auxIFood.AppDelivery = "E"
                                    auxIFood.IdDelivery = itens.id
                                    auxIFood.Code = itens.id
                                    auxIFood.TipoLcto = "T"
                                    auxIFood.InsereIFood(auxIFood)
                                End If
                            ElseIf mCint(itens.table) = 0 And ArqJSon.Trim.Length = 0 Then
                                ' Reached on a fresh poll by any order with table zero that was
                                ' not taken above. That covers an order with neither table nor
                                ' card, and also a card-only order that PedidoJaProcessado reports
                                ' as done. Both are acknowledged and logged as having no table.
                                Dim client As RestClient
                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                    client = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                Else
                                    client = New RestClient("https://developers.oimenu.com.br/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                End If
                                Dim request = New RestRequest(Method.PUT)
                                Dim response As IRestResponse = client.Execute(request)
                                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                    ' This row shows 0 in the card column, since no record was
                                    ' looked up.
                                    DataGridView1.Rows.Add(False, "OiMenu", "Falha", "Lançamento OiMenu Nao Tem Mesa", " ", "Erro", " ", "Erro", 0, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.id, " ", " ", False, " ")
                                    DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Pedido", " ", itens.id, "Mesa/Comanda", "", mCstr(itens.card).Trim, "Falha", "", "Lançamento Nao Tem Mesa", "", "", "", "", "", "", "")
                                End If
                            Else
                                ' Reached by a fresh-poll order that has a table and is already
                                ' processed, and by a replayed order with neither table nor card.
                                ' The four values are reset before PedidoJaProcessado is called
                                ' again.
                                IdPedido = itens.id
                                AppDelivery = "E" 'Integração OiMenu
                                PastaLeitura = ""
                                RetIFood = Nothing
                                ' A fresh poll of an order already processed only acknowledges it
                                ' and logs "Pedido Já Processado", without inserting anything. On
                                ' a replay this branch does nothing.
                                If PedidoJaProcessado(IdPedido, AppDelivery, PastaLeitura, RetIFood) And ArqJSon.Trim.Length = 0 Then
                                    Dim client As RestClient
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        client = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                    Else
                                        client = New RestClient("https://developers.oimenu.com.br/api/v1/order/" & itens.id & "/received?token=" & VOiMenuToken)
                                    End If
                                    Dim request = New RestRequest(Method.PUT)
                                    Dim response As IRestResponse = client.Execute(request)
                                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                        ' The entry is written only when the acknowledgement
                                        ' succeeds. It carries status "Falha" with the reason
                                        ' "Pedido Já Processado".
                                        InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Pedido", " ", mCstr(itens.id).Trim(), "Mesa/Comanda", "", mCstr(itens.card).Trim, "Falha", "", "Pedido Já Processado", "", "", "", "", "", "", "")
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If
            ' Events and the push of local changes run only on a fresh poll, never when replaying
            ' a saved file.
            If ArqJSon.Trim.Length = 0 Then
                msgJson = ""
                Dim clientEvento As RestClient
                If VOiMenuIPPorta.Trim.Length > 0 Then
                    ' From here on, events, their acknowledgements and every sync call send the
                    ' token as a Bearer header instead of in the query string.
                    clientEvento = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/events")
                Else
                    clientEvento = New RestClient("https://developers.oimenu.com.br/api/v1/events")
                End If

                Dim requestEvento = New RestRequest(Method.GET)
                requestEvento.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                Dim responseEvento As IRestResponse = clientEvento.Execute(requestEvento)
                If responseEvento.StatusCode >= 200 And responseEvento.StatusCode <= 205 Then
                    ' A body in range that is not valid JSON for eventos throws and ends the pass
                    ' before any table sync runs.
                    retEventos = (JsonConvert.DeserializeObject(Of eventos)(responseEvento.Content))
                End If
                ' As with orders, the events are walked only when success is set and count is
                ' above zero; count decides, not the size of data.
                If Not retEventos Is Nothing AndAlso retEventos.success Then
                    If mCint(retEventos.count) > 0 Then
                        ' itens is reused as the loop name and now holds one event, with its type,
                        ' date, data and id.
                        For Each itens In retEventos.data
                            ' The type is matched after trimming and upper-casing. Example: "
                            ' the-check " matches.
                            If mCstr(itens.type).Trim.ToUpper = "THE-CHECK" Then
                                ' Characters 1-4, 6-7 and 9-10 of mCdate's text are rearranged
                                ' into day/month/year before CDate. This expects year-first text
                                ' and a culture that reads day first. Events older than DataConfig
                                ' are skipped here but are still acknowledged below.
                                If Not itens.data Is Nothing AndAlso CDate(mId(mCdate(itens.[date]), 9, 2) & "/" & mId(mCdate(itens.[date]), 6, 2) & "/" & mId(mCdate(itens.[date]), 1, 4)) >= CDate(DataConfig) Then
                                    ' EnviaConta gets the table number from the event data, and
                                    ' the grid row repeats that number in two columns.
                                    Dim termin As New Termin1
                                    termin.EnviaConta(itens.data.table)
                                    DataGridView1.Rows.Add(False, "OiMenu", "Pre-Conta", itens.data.table, "OK", " ", " ", "OK", itens.data.table, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", "", False, " ")
                                    DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()
                                End If
                            End If
                            If mCstr(itens.type).Trim.ToUpper = "CALL-WAITER" Then
                                ' Call-waiter events use the same date filter as check events. An
                                ' event whose data is Nothing is skipped here but still
                                ' acknowledged below.
                                If Not itens.data Is Nothing AndAlso CDate(mId(mCdate(itens.[date]), 9, 2) & "/" & mId(mCdate(itens.[date]), 6, 2) & "/" & mId(mCdate(itens.[date]), 1, 4)) >= CDate(DataConfig) Then
                                    Dim termin As New Termin1
                                    Dim opcs As String = ""
                                    ' Blank options are skipped, and the rest are joined by "\"
                                    ' without a leading separator. Example: "água" and
                                    ' "guardanapo" give "água\guardanapo".
                                    For Each op In itens.data.options
                                        ' Example: options "água", " " and "gelo" give
                                        ' "água\gelo", because the blank entry is dropped before
                                        ' joining.
                                        If op.Trim.Length > 0 Then
                                            If opcs.Trim.Length > 0 Then
                                                opcs &= "\" & op
                                            Else
                                                opcs = op
                                            End If
                                        End If
                                    Next
                                    ' When no option is usable, an empty string is passed as the
                                    ' second argument.
                                    termin.ChamaGarcon(itens.data.table, opcs)
                                    DataGridView1.Rows.Add(False, "OiMenu", "Chama_Garçon", itens.data.table, "OK", " ", " ", "OK", itens.data.table, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", opcs, False, " ")
                                    DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()
                                End If
                            End If
                            ' Every event is marked received, whatever its type or date. Types
                            ' other than the two handled above are therefore acknowledged without
                            ' any action.
                            Dim clientConfirmaEvento As RestClient
                            If VOiMenuIPPorta.Trim.Length > 0 Then
                                ' The acknowledgement path holds the event id, and the call is
                                ' made for each event only after its handler ran. A handler that
                                ' throws therefore leaves that event and every later one
                                ' unacknowledged.
                                clientConfirmaEvento = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/event/" & itens.id & "/received")
                            Else
                                clientConfirmaEvento = New RestClient("https://developers.oimenu.com.br/api/v1/event/" & itens.id & "/received")
                            End If
                            Dim requestConfirmaEvento = New RestRequest(Method.PUT)
                            requestConfirmaEvento.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                            Dim responseConfirmaEvento As IRestResponse = clientConfirmaEvento.Execute(requestConfirmaEvento)
                            If responseConfirmaEvento.StatusCode >= 200 And responseConfirmaEvento.StatusCode <= 205 Then
                                ' Assigning retEventos here does not change the For Each, which
                                ' keeps enumerating the list fetched before the loop.
                                retEventos = (JsonConvert.DeserializeObject(Of eventos)(responseConfirmaEvento.Content))
                            End If
                        Next

                    End If
                End If
                ' Table closing, item cancels, item pushes and transfers are only sent when
                ' VUtilizaOiMenuNaMesa is set.
                If VUtilizaOiMenuNaMesa Then
                    ' The sync steps below work from lists that the Funcoes and Termin1 helpers
                    ' return, so each pass handles whatever those lists hold at that moment.
                    Dim lstMesas As New List(Of Mesa)
                    Dim cliFunc As New Funcoes
                    lstMesas = cliFunc.RetornaListaMesaParaFechamento()
                    ' With no table to close, this loop is skipped and the cancelled-item step
                    ' still runs.
                    If lstMesas.Count > 0 Then
                        ' Each table is either closed whole or has its listed items cancelled one
                        ' at a time, never both.
                        For Each Mesa In lstMesas
                            ' A table with no listed items, or flagged for total closing, is
                            ' closed whole; Dependente selects the card endpoint instead of the
                            ' table one. Otherwise each listed item is cancelled one by one.
                            If Mesa.FechamentoTotalDaMesa OrElse Mesa.ListaItens Is Nothing OrElse Mesa.ListaItens.Count = 0 Then
                                Dim clientFechamento As RestClient
                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                    If Not Mesa.Dependente Then
                                        ' Dependente picks the card endpoint instead of the table
                                        ' one. The number in the path is NumeroMesa in both cases.
                                        clientFechamento = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & Mesa.NumeroMesa & "/close")
                                    Else
                                        clientFechamento = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/card/" & Mesa.NumeroMesa & "/close")
                                    End If

                                Else
                                    If Not Mesa.Dependente Then
                                        clientFechamento = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & Mesa.NumeroMesa & "/close")
                                    Else
                                        clientFechamento = New RestClient("https://developers.oimenu.com.br/api/v1/card/" & Mesa.NumeroMesa & "/close")
                                    End If

                                End If
                                Dim request = New RestRequest(Method.PUT)
                                request.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                ' The close PUT has no body.
                                Dim response As IRestResponse = clientFechamento.Execute(request)
                                ' Only the status decides success here; the body of a successful
                                ' close is not read.
                                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "close - Fechamento Total Mesa", "Mesa/Comanda", "", Mesa.NumeroMesa, "Resultado", "", "OK", "", "", "", "", "", "", "")
                                    ' With IdUData at zero the service is told the table is
                                    ' closed, but the local record is not changed.
                                    If Mesa.IdUData > 0 Then
                                        ' The grid row appears only when AlteraParaMesaFechada
                                        ' reports true. The log entry above is written either way.
                                        If cliFunc.AlteraParaMesaFechada(Mesa.IdUData) Then
                                            DataGridView1.Rows.Add(False, "OiMenu", "Fecha-Mesa", Mesa.NumeroMesa, "OK", " ", " ", "OK", Mesa.NumeroMesa, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, " ")
                                            DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Refresh()
                                        End If
                                    End If
                                Else
                                    ' On failure the response body goes to the log, and the status
                                    ' code with its description goes to the request grid.
                                    ' AlteraParaMesaFechada is not called.
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "close - Fechamento Total Mesa", "Mesa/Comanda", "", Mesa.NumeroMesa, "Resultado", "", "Falha", "Motivo", "", response.Content, "", "", "", "")
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Mesa Fechada à Transferir para OiMenu - " & Mesa.NumeroMesa & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mesa.NumeroMesa & "/close  -  Resposta >> " & response.StatusCode.ToString.Trim & " - " & response.StatusDescription)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Else
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Mesa Fechada à Transferir para OiMenu - " & Mesa.NumeroMesa & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mesa.NumeroMesa & "/close  -  Resposta >> " & response.StatusCode.ToString.Trim & " - " & response.StatusDescription)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    End If
                                End If
                            Else
                                ' Items are sent with one request each, and a failed cancel does
                                ' not stop the next one.
                                For Each ite In Mesa.ListaItens
                                    ' The table number is taken from the first four characters of
                                    ' Cartao. Items without a service id are skipped.
                                    If Mid(Mesa.Cartao, 1, 4).Trim.Length > 0 And mCstr(ite.id).Trim.Length > 0 Then
                                        Dim clientCancelaItemFechamento As RestClient
                                        If VOiMenuIPPorta.Trim.Length > 0 Then
                                            ' The path uses the first four characters of Cartao,
                                            ' trimmed, plus the item's service id. Example: Cartao
                                            ' "12  03" gives table "12".
                                            clientCancelaItemFechamento = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(Mesa.Cartao, 1, 4).Trim & "/item/" & ite.id.Trim & "/cancel")
                                        Else
                                            clientCancelaItemFechamento = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & Mid(Mesa.Cartao, 1, 4).Trim & "/item/" & ite.id.Trim & "/cancel")
                                        End If

                                        Dim requestCancelaItemFechamento = New RestRequest(Method.PUT)
                                        requestCancelaItemFechamento.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                        Dim responseCancelaItemFechamento As IRestResponse = clientCancelaItemFechamento.Execute(requestCancelaItemFechamento)
                                        If responseCancelaItemFechamento.StatusCode >= 200 And responseCancelaItemFechamento.StatusCode <= 205 Then
                                            ' Each successful cancel is logged under NumeroMesa,
                                            ' while the URL used the number cut from Cartao.
                                            InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "cancel - Fechamento Parcial Mesa", "Mesa/Comanda", "", Mesa.NumeroMesa, "Resultado", "", "OK", "", "", "", "", "", "", "")
                                            If Mesa.IdUData > 0 Then
                                                ' AlteraParaMesaFechada runs after every successful
                                                ' item cancel, not once per table.
                                                If cliFunc.AlteraParaMesaFechada(Mesa.IdUData) Then
                                                    DataGridView1.Rows.Add(False, "OiMenu", "Cancela Item", Mesa.NumeroMesa, "OK", " ", " ", "OK", Mesa.NumeroMesa, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, " ")
                                                    DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Refresh()
                                                End If
                                            End If
                                        Else
                                            ' A failed cancel leaves AlteraParaMesaFechada
                                            ' uncalled for that item, and the remaining items are
                                            ' still sent.
                                            InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "cancel - Fechamento Parcial Mesa", "Mesa/Comanda", "", Mesa.NumeroMesa, "Resultado", "", "Falha", "Motivo", "", responseCancelaItemFechamento.Content, "", "", "", "")
                                            If VOiMenuIPPorta.Trim.Length > 0 Then
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos Cancelados no Taltatix à Transferir Para OiMenu - " & Mesa.Cartao & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(Mesa.Cartao, 1, 4).Trim & "/item/" & ite.id.Trim & "/cancel  -  Resposta >> " & responseCancelaItemFechamento.StatusCode.ToString.Trim & " - " & responseCancelaItemFechamento.StatusDescription)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Else
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos Cancelados no Taltatix à Transferir Para OiMenu - " & Mesa.Cartao & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(Mesa.Cartao, 1, 4).Trim & "/item/" & ite.id.Trim & "/cancel  -  Resposta >> " & responseCancelaItemFechamento.StatusCode.ToString.Trim & " - " & responseCancelaItemFechamento.StatusDescription)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                    '**** Itens Cancelados ***
                    Dim lstTermin1 As New List(Of Termin1)
                    ' The same Termin1 instance reads both pending lists and applies every later
                    ' update for them.
                    Dim cliTermin1 As New Termin1
                    ' These are local rows cancelled in this system that still have to be
                    ' cancelled on the service.
                    lstTermin1 = cliTermin1.RetornaListaTermin1CanceladosParaCancelarNoOiMenu("", Nothing)
                    ' A Nothing list skips the step, and an empty list simply runs no iterations.
                    If Not lstTermin1 Is Nothing Then
                        For Each itens In lstTermin1
                            ' Only rows with a table and a service item id are cancelled there.
                            ' The local row is removed only after the service confirms, and on
                            ' failure it is left for a later pass.
                            If itens.MESA > 0 And mCstr(itens.IdLanctoAppIntegracao).Trim.Length > 0 Then
                                Dim clientCancelaItem As RestClient
                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                    ' Here the table number is MESA itself, not a part cut from a
                                    ' card string.
                                    clientCancelaItem = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item/" & itens.IdLanctoAppIntegracao.Trim & "/cancel")
                                Else
                                    clientCancelaItem = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item/" & itens.IdLanctoAppIntegracao.Trim & "/cancel")
                                End If
                                Dim requestCancelaItem = New RestRequest(Method.PUT)
                                requestCancelaItem.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                Dim responseCancelaItem As IRestResponse = clientCancelaItem.Execute(requestCancelaItem)
                                If responseCancelaItem.StatusCode >= 200 And responseCancelaItem.StatusCode <= 205 Then
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "cancel - Cancelamento de Item", "Mesa/Comanda", "", itens.MESA, "Resultado", "", "OK", "", "", "", "", "", "", "")
                                    ' The local row is removed by IdTermin1 only after the service
                                    ' accepted the cancel. The grid row appears only when that
                                    ' removal reports true.
                                    If cliTermin1.ExcluiTermin1ParaOiMenu(itens.IdTermin1) Then
                                        DataGridView1.Rows.Add(False, "OiMenu", "Item Cancelado", itens.NOMEPROD, "OK", " ", " ", "OK", itens.MESA.ToString.Trim, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, " ")
                                        DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Refresh()
                                    End If
                                Else
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "cancel - Cancelamento de Item", "Mesa/Comanda", "", itens.MESA, "Resultado", "", "Falha", "Motivo", "", responseCancelaItem.Content, "", "", "", "")
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos Cancelados no Taltatix à Transferir Para OiMenu - " & itens.MESA & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item/" & itens.IdLanctoAppIntegracao.Trim & "/cancel  -  Resposta >> " & responseCancelaItem.StatusCode.ToString.Trim & " - " & responseCancelaItem.StatusDescription)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Else
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos Cancelados no Taltatix à Transferir Para OiMenu - " & itens.MESA & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item/" & itens.IdLanctoAppIntegracao.Trim & "/cancel  -  Resposta >> " & responseCancelaItem.StatusCode.ToString.Trim & " - " & responseCancelaItem.StatusDescription)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    End If
                                End If

                            End If
                        Next
                    End If
                    '************* Insere Item ************************
                    Dim lstTermin1aInserir As New List(Of Termin1)
                    ' Rows without a service id are POSTed as new items with code, name, quantity
                    ' and unit price. Rows that already have one are updated with a PUT.
                    lstTermin1aInserir = cliTermin1.RetornaListaTermin1ParaLancarNoOiMenu("", Nothing)
                    If Not lstTermin1aInserir Is Nothing Then
                        For Each itens In lstTermin1aInserir
                            ' Rows with a table and no service id yet are created on the service
                            ' with a POST.
                            If itens.MESA > 0 And mCstr(itens.IdLanctoAppIntegracao).Trim.Length = 0 Then
                                Dim clientCancelaItem As RestClient
                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                    clientCancelaItem = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item")
                                Else
                                    clientCancelaItem = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item")
                                End If

                                Dim requestCancelaItem = New RestRequest(Method.POST)
                                ' Content-Type is sent as a header next to the Bearer token, and
                                ' the JSON text goes in the body.
                                requestCancelaItem.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                requestCancelaItem.AddHeader("Content-Type", "application/json")
                                ' Example: PROD 105, NOMEPROD "Suco", QUANT 2 and VALOR 22 go out
                                ' as code "105", name "Suco", quantity 2 and price 22.
                                Dim retDadosItem As New AdicionaItem
                                retDadosItem.code = itens.PROD.ToString.Trim
                                retDadosItem.name = itens.NOMEPROD
                                retDadosItem.quantity = itens.QUANT
                                retDadosItem.price = itens.VALOR
                                requestCancelaItem.AddParameter("undefined", JsonConvert.SerializeObject(retDadosItem), ParameterType.RequestBody)
                                Dim responseCancelaItem As IRestResponse = clientCancelaItem.Execute(requestCancelaItem)
                                ' The log below records "OK" whenever the status is in range, even
                                ' when the body reports no success. In that case no id is saved,
                                ' and the row keeps an empty IdLanctoAppIntegracao.
                                If responseCancelaItem.StatusCode >= 200 And responseCancelaItem.StatusCode <= 205 Then
                                    ' A body in range that cannot be read as RetornaAdicionaItem
                                    ' throws and ends the pass.
                                    Dim retAdicItem = (JsonConvert.DeserializeObject(Of RetornaAdicionaItem)(responseCancelaItem.Content))
                                    If Not retAdicItem Is Nothing Then
                                        ' The id is stored only when success is set, data is
                                        ' present and its id is not blank. Otherwise the body goes
                                        ' to the request grid.
                                        If retAdicItem.success AndAlso Not retAdicItem.data Is Nothing AndAlso mCstr(retAdicItem.data.id).Trim.Length > 0 Then
                                            ' Once the returned id is stored, the next pass sends
                                            ' this row through the PUT branch instead of creating
                                            ' it again.
                                            If cliTermin1.AlteraTermin1ComIDOiMenu(itens.IdTermin1, retAdicItem.data.id) Then
                                                DataGridView1.Rows.Add(False, "OiMenu", "Item Transferido", itens.NOMEPROD, "OK", " ", " ", "OK", itens.MESA.ToString.Trim, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, " ")
                                                DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Refresh()
                                            End If
                                        Else
                                            If VOiMenuIPPorta.Trim.Length > 0 Then
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.Content)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Else
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.Content)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            End If
                                        End If
                                    End If
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "item - Transferencia de Item", "Mesa/Comanda", "", itens.MESA, "Resultado", "", "OK", "", "", "", "", "", "", "")
                                Else
                                    ' A status outside the range leaves IdLanctoAppIntegracao
                                    ' empty, so the row still meets the condition of this POST
                                    ' branch. Both grids and the log record the failure, with the
                                    ' status here and the body in the log.
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.StatusCode.ToString.Trim & " - " & responseCancelaItem.StatusDescription)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Else
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.StatusCode.ToString.Trim & " - " & responseCancelaItem.StatusDescription)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    End If
                                    InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "item - Transferencia de Item", "Mesa/Comanda", "", itens.MESA, "Resultado", "", "Falha", "Motivo", "", responseCancelaItem.Content, "", "", "", "")
                                End If
                            Else
                                ' Rows with MESA at zero or below also end up in this Else, and
                                ' nothing is sent for them.
                                If itens.MESA > 0 And mCstr(itens.IdLanctoAppIntegracao).Trim.Length > 0 Then
                                    ' The update addresses the item by its stored service id,
                                    ' under the row's table.
                                    Dim clientCancelaItem As RestClient
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        clientCancelaItem = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item/" & itens.IdLanctoAppIntegracao.Trim)
                                    Else
                                        clientCancelaItem = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item/" & itens.IdLanctoAppIntegracao.Trim)
                                    End If

                                    ' Same headers as the POST; only the method and the path with
                                    ' the item id differ.
                                    Dim requestCancelaItem = New RestRequest(Method.PUT)
                                    requestCancelaItem.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                    requestCancelaItem.AddHeader("Content-Type", "application/json")
                                    Dim retDadosItem As New AdicionaItem
                                    ' The update sends only quantity and unit price. Example:
                                    ' QUANT 2 and VALOR 22 go out as quantity 2 and price 22.
                                    retDadosItem.quantity = itens.QUANT
                                    retDadosItem.price = itens.VALOR
                                    ' With default settings, Newtonsoft still writes the unset
                                    ' code and name, using their default values.
                                    requestCancelaItem.AddParameter("undefined", JsonConvert.SerializeObject(retDadosItem), ParameterType.RequestBody)
                                    Dim responseCancelaItem As IRestResponse = clientCancelaItem.Execute(requestCancelaItem)
                                    If responseCancelaItem.StatusCode >= 200 And responseCancelaItem.StatusCode <= 205 Then
                                        Dim retAdicItem = (JsonConvert.DeserializeObject(Of RetornaAdicionaItem)(responseCancelaItem.Content))
                                        If Not retAdicItem Is Nothing Then
                                            ' The id returned by the update is stored again
                                            ' through AlteraTermin1ComIDOiMenu, and the grid row
                                            ' depends on that call reporting true.
                                            If retAdicItem.success AndAlso Not retAdicItem.data Is Nothing AndAlso mCstr(retAdicItem.data.id).Trim.Length > 0 Then
                                                If cliTermin1.AlteraTermin1ComIDOiMenu(itens.IdTermin1, retAdicItem.data.id) Then
                                                    DataGridView1.Rows.Add(False, "OiMenu", "Item Transferido", itens.NOMEPROD, "OK", " ", " ", "OK", itens.MESA.ToString.Trim, Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, " ")
                                                    DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Refresh()
                                                End If
                                            Else
                                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                                    DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA.ToString.Trim & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.Content)
                                                    DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                Else
                                                    DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA.ToString.Trim & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.Content)
                                                    DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                End If
                                            End If
                                        End If
                                        ' As in the POST branch, the log says "OK" for any status
                                        ' in range.
                                        InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "item - Transferencia de Item", "Mesa/Comanda", "", itens.MESA.ToString.Trim, "Resultado", "", "OK", "", "", "", "", "", "", "")
                                    Else
                                        If VOiMenuIPPorta.Trim.Length > 0 Then
                                            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA.ToString.Trim & "  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.StatusCode.ToString.Trim & " - " & responseCancelaItem.StatusDescription)
                                            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Else
                                            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Lançamentos à Transferir Para OiMenu - " & itens.MESA.ToString.Trim & "  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & itens.MESA.ToString.Trim & "/item" & "  -  Resposta >> " & responseCancelaItem.StatusCode.ToString.Trim & " - " & responseCancelaItem.StatusDescription)
                                            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        End If
                                        InsereLogOperacional(Operador, "Integração", "OiMenu", "", 0, "Evento", " ", "item - Transferencia de Item", "Mesa/Comanda", "", itens.MESA.ToString.Trim, "Resultado", "", "Falha", "Motivo", "", responseCancelaItem.Content, "", "", "", "")
                                    End If
                                End If
                            End If
                        Next
                    End If

                    '****** Transferencia de Mesa *******
                    Dim ultCartOrig As String = ""
                    Dim ultCartDest As String = ""
                    ' Rows are handled in list order. That order matters, because each full
                    ' transfer is compared with the previous one that was sent.
                    Dim lstTData As List(Of TData) = cliFunc.RetornaListaTDataParaTransferencia()
                    If lstTData.Count > 0 Then
                        ' Collects every row to be marked concluded. Rows are added only in the
                        ' branches for a 200 to 205 status.
                        Dim lstTDataTotal As New List(Of TData)
                        For Each itens In lstTData
                            ' A full transfer is sent only when both origin and destination differ
                            ' from the last full transfer sent. An item transfer in between clears
                            ' that memory. Rows skipped here are not added to lstTDataTotal.
                            If itens.TransferenciaTotal = "S" And ultCartOrig <> itens.CartaoOrigem And ultCartDest <> itens.CartaoDestino Then
                                ' Example: after a full transfer from card 0012 to 0020, a
                                ' following full row from 0012 to 0030 is also skipped, because
                                ' the origin matches even though the destination differs.
                                ultCartOrig = itens.CartaoOrigem
                                ' The memory is set before the request is sent, so a later
                                ' matching row is skipped even when this request fails.
                                ultCartDest = itens.CartaoDestino
                                Dim clientTransferencia As RestClient
                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                    ' The origin table is the first four characters of
                                    ' CartaoOrigem, trimmed.
                                    clientTransferencia = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer")
                                Else
                                    clientTransferencia = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer")
                                End If
                                Dim requestTransferenciaMesa = New RestRequest(Method.PUT)
                                requestTransferenciaMesa.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                requestTransferenciaMesa.AddHeader("Content-Type", "application/json")
                                Dim retDadosMesa As New NovaMesa
                                ' Only the first four characters of the destination card are sent
                                ' as the new table number.
                                retDadosMesa.new_table = Mid(itens.CartaoDestino, 1, 4).Trim
                                ' For a full transfer, the body holds only new_table.
                                requestTransferenciaMesa.AddParameter("undefined", JsonConvert.SerializeObject(retDadosMesa), ParameterType.RequestBody)
                                Dim responseCancelaItem As IRestResponse = clientTransferencia.Execute(requestTransferenciaMesa)
                                ' Any 200-205 reply adds the row to lstTDataTotal, even if success
                                ' is false, so it is marked concluded. Rows whose HTTP call failed
                                ' are left out and stay pending.
                                If responseCancelaItem.StatusCode >= 200 And responseCancelaItem.StatusCode <= 205 Then
                                    ' A body in range that cannot be read as transfereItem throws
                                    ' here and ends the pass.
                                    Dim auxRet = (JsonConvert.DeserializeObject(Of transfereItem)(responseCancelaItem.Content))
                                    If Not auxRet Is Nothing Then
                                        If auxRet.success Then
                                            Dim auxTotal As TData = itens
                                            lstTDataTotal.Add(auxTotal)
                                            ' The reply body is kept in the grid's last column.
                                            DataGridView1.Rows.Add(False, "OiMenu", "Transfere-Mesa", Mid(itens.CartaoOrigem, 1, 4), "OK", " ", " ", "OK", Mid(itens.CartaoDestino, 1, 4), Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, responseCancelaItem.Content)
                                            DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Refresh()
                                        Else
                                            ' A reply with success false still adds the row, so it
                                            ' is marked concluded together with the successes, and
                                            ' the service's message is shown once in the request
                                            ' grid.
                                            Dim auxTotal As TData = itens
                                            lstTDataTotal.Add(auxTotal)
                                            If VOiMenuIPPorta.Trim.Length > 0 Then
                                                ' The message shows the full card strings remembered
                                                ' above, while the URL shows the cut table number.
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer  -  Resposta >> " & auxRet.message)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Else
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer  -  Resposta >> " & auxRet.message)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            End If
                                        End If
                                    Else
                                        Dim auxTotal As TData = itens
                                        lstTDataTotal.Add(auxTotal)
                                        If VOiMenuIPPorta.Trim.Length > 0 Then
                                            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Else
                                            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        End If
                                    End If
                                Else
                                    ' A status outside the range adds the row to neither list, so
                                    ' AlteraTDataParaConcluidoTransferenciaOiMenu does not receive
                                    ' it.
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Else
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    End If
                                End If
                            ElseIf itens.TransferenciaTotal <> "S" Then
                                ultCartOrig = ""
                                ultCartDest = ""
                                Dim clientTransferencia As RestClient
                                If VOiMenuIPPorta.Trim.Length > 0 Then
                                    ' A partial transfer addresses the single item by its service
                                    ' id, under the origin table.
                                    clientTransferencia = New RestClient(VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer")
                                Else
                                    clientTransferencia = New RestClient("https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer")
                                End If
                                Dim requestTransferenciaMesa = New RestRequest(Method.PUT)
                                requestTransferenciaMesa.AddHeader("Authorization", "Bearer " & VOiMenuToken)
                                requestTransferenciaMesa.AddHeader("Content-Type", "application/json")
                                Dim retDadosMesa As New NovaMesa
                                retDadosMesa.new_table = Mid(itens.CartaoDestino, 1, 4).Trim
                                ' A partial transfer also sends the quantity to move.
                                retDadosMesa.quantity = itens.quantidade
                                requestTransferenciaMesa.AddParameter("undefined", JsonConvert.SerializeObject(retDadosMesa), ParameterType.RequestBody)
                                Dim responseCancelaItem As IRestResponse = clientTransferencia.Execute(requestTransferenciaMesa)
                                ' The handling matches the full transfer. Any reply in range,
                                ' parsed or not, adds the row to lstTDataTotal, and only a status
                                ' outside the range leaves it out.
                                If responseCancelaItem.StatusCode >= 200 And responseCancelaItem.StatusCode <= 205 Then
                                    Dim auxRet = (JsonConvert.DeserializeObject(Of transfereItem)(responseCancelaItem.Content))
                                    If Not auxRet Is Nothing Then
                                        If auxRet.success Then
                                            Dim auxTotal As TData = itens
                                            lstTDataTotal.Add(auxTotal)
                                            DataGridView1.Rows.Add(False, "OiMenu", "Transfere-Mesa", Mid(itens.CartaoOrigem, 1, 4), "OK", " ", " ", "OK", Mid(itens.CartaoDestino, 1, 4), Now.ToShortDateString & " " & Now.ToShortTimeString, "", " ", " ", False, responseCancelaItem.Content)
                                            DataGridView1.CurrentCell = Me.DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Refresh()
                                        Else
                                            Dim auxTotal As TData = itens
                                            lstTDataTotal.Add(auxTotal)
                                            If VOiMenuIPPorta.Trim.Length > 0 Then
                                                ' The memory was cleared at the start of this
                                                ' branch, so origin and destination show empty in
                                                ' these messages. The URL still carries the origin
                                                ' table and the item id.
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer  -  Resposta >> " & auxRet.message)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Else
                                                DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer  -  Resposta >> " & auxRet.message)
                                                DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            End If
                                        End If
                                    Else
                                        Dim auxTotal As TData = itens
                                        lstTDataTotal.Add(auxTotal)
                                        If VOiMenuIPPorta.Trim.Length > 0 Then
                                            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Else
                                            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        End If
                                    End If
                                Else
                                    If VOiMenuIPPorta.Trim.Length > 0 Then
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> " & VOiMenuIPPorta.Trim & "/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Else
                                        DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Transferencia de Mesa de Itens - Mesa Origem: " & ultCartOrig & " - Mesa Destino: " & ultCartDest & "  -  Requisição Enviada >> https://developers.oimenu.com.br/api/v1/table/" & Mid(itens.CartaoOrigem, 1, 4).Trim & "/item/" & itens.IdLanctoAppIntegracao.ToString.Trim & "/transfer  -  Resposta >> " & responseCancelaItem.Content)
                                        DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    End If
                                End If
                            End If
                        Next
                        ' An empty collection skips the call, so a pass in which every transfer
                        ' failed at the HTTP level marks nothing.
                        If lstTDataTotal.Count > 0 Then
                            ' All collected rows are marked concluded in one call after the loop.
                            ' An exception earlier in the loop skips this step, so none of them
                            ' are marked.
                            cliFunc.AlteraTDataParaConcluidoTransferenciaOiMenu(lstTDataTotal)
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            ' Any exception ends the whole pass, including the orders, events and sync steps still
            ' pending, and is shown as a red row.
            DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - " & ex.Message)
            ' Setting BackColor on the new row's default style is what colours the error row red.
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = Me.DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()
        End Try
    End Function
End Class
