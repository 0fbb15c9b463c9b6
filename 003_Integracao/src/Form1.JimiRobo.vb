' Polls a remote service for pending orders, turns each one into a local order line, and then
' reports locally ready tables back as closed. In the first phase, a GET returns a JSON batch. The
' raw JSON is appended to a timestamped file, and each order is matched to a card and a product
' before being stored through Termin1, printed to the kitchen, shown in DataGridView1 and logged
' through IFood. In the second phase, each table listed by JimiRobo.Funcoes is sent as a PUT and
' marked closed locally only after the server accepts it. Any exception stops both phases and is
' written in red to DataGridRequisicao.
Imports Integracao.JimiRobo
Imports System.Net
Imports RestSharp
Imports Newtonsoft.Json
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs synchronously on the form's thread, so the HTTP calls and database work block the UI
    ''' until they finish. A non-empty ArqJson returns at once without doing either phase.
    ''' </summary>
    Public Function ProcuraPedidosPendentesJimiRobo(Optional ArqJson As String = "")
        Try
            If ArqJson.Trim.Length > 0 Then
                Exit Function
            End If

            ' Both the base address and the client token must be non-blank, or the fetch phase is
            ' skipped entirely. Because `And` is used instead of `AndAlso`, both sides are always
            ' evaluated.
            If VIpPortaJimiRobo.Trim.Length > 0 And Module1.VClientTokenJimiRobo.Trim.Length > 0 Then
                ' The token travels in the query string, and the base address is expected to
                ' include scheme and port.
                Dim client As New RestClient(VIpPortaJimiRobo & "/robo/v3/buscapedidos?token=" & Module1.VClientTokenJimiRobo)
                Dim request As New RestRequest(Method.GET)
                Dim response As IRestResponse = client.Execute(request)
                ' Any status from 200 to 205 counts as success. Other statuses skip the batch
                ' silently and go straight to the closing phase.
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    ' The nested checks that follow drop the batch when the body deserializes to
                    ' Nothing, when ok is false, or when the order list is missing or empty.
                    Dim retorno As RetornoPedido = JsonConvert.DeserializeObject(Of RetornoPedido)(response.Content)
                    If retorno IsNot Nothing Then
                        If retorno.ok Then
                            If retorno.pedidos IsNot Nothing Then
                                If retorno.pedidos.Count > 0 Then
                                    Dim ArqGeradoArquivoJson As String = response.Content
                                    Dim ListaTermin1 As New List(Of Termin1)
                                    Dim _Comanda As Long = 0
                                    If ArqJson.Trim.Length = 0 Then
                                        If Not Directory.Exists(Application.StartupPath & "\JimiRobo") Then
                                            Directory.CreateDirectory(Application.StartupPath & "\JimiRobo")
                                        End If
                                        If Directory.Exists(Application.StartupPath & "\JimiRobo") Then
                                            ' The file name joins the short date and short time
                                            ' with their "/" and ":" separators removed. Because
                                            ' the writer opens in append mode, fetches within the
                                            ' same minute add lines to the same file instead of
                                            ' overwriting it.
                                            Using Arquivo As StreamWriter = New StreamWriter(Application.StartupPath & "\JimiRobo\Ped" &
                                                                                             Now.ToShortDateString.Trim.Replace("/", "") &
                                                                                             Now.ToShortTimeString.Trim.Replace(":", "") & ".Json", True)
                                                Dim LinhaArquivoTxt As String = ArqGeradoArquivoJson
                                                Arquivo.WriteLine("" & LinhaArquivoTxt)
                                                Arquivo.Close()
                                            End Using
                                        End If
                                    End If
                                    For Each _Pedido In retorno.pedidos
                                        ' When CheckBox1 is ticked, orders are still saved to the
                                        ' JSON file but none are inserted, printed or logged.
                                        If Not CheckBox1.Checked Then
                                            ' Orders whose comanda does not convert through mCint
                                            ' to a positive number are skipped.
                                            If mCint(_Pedido.comanda, 0) > 0 Then
                                                Dim _Impressora As String = ""
                                                Dim Comanda As String = mCint(_Pedido.comanda, 0).ToString.Trim
                                                Dim wCartao As New Cartao
                                                ' The card is looked up by the comanda number. An
                                                ' empty CARTAO means no open card exists, and the
                                                ' order is skipped.
                                                wCartao = wCartao.RetornaCartao(Comanda)
                                                If wCartao.CARTAO.Length > 0 Then
                                                    ' Chr(65) is "A", so grouping letters start at A.
                                                    ' Both indice and Total are recreated for every
                                                    ' order, so grouping never carries over between
                                                    ' orders.
                                                    Dim indice As Integer = 65
                                                    Dim Total As Double = 0
                                                    Dim wProduto As New ProdutoTaltatix
                                                    ' Only the digits of codProdutoErp are used as the
                                                    ' product code. The lookup fills wProduto in place,
                                                    ' which is passed as an argument.
                                                    wProduto.RetornaProduto(RetornaSomenteNumero(_Pedido.codProdutoErp), 1, "", mCdec(RetornaValorFormatado(_Pedido.valorTotal, False)), "", wProduto, False, False)

                                                    ' A product counts as found only when its CODIGO
                                                    ' converts to a positive number; otherwise the order
                                                    ' is dropped with no grid entry.
                                                    If Val(mCint(wProduto.CODIGO, 0)) > 0 Then
                                                        Dim wTermin1 As New Termin1
                                                        wTermin1.aplicacao = "I"
                                                        wTermin1.BARRA = wProduto.BARRA
                                                        wTermin1.CANCELA = ""
                                                        ' The card key stored on the line is the card number
                                                        ' followed by its SEQUENCIA passed through
                                                        ' ColocaEspaco with width 4, while MESA below keeps
                                                        ' the bare card number.
                                                        wTermin1.CARTAO = wCartao.CARTAO & ColocaEspaco(wCartao.SEQUENCIA.ToString.Trim, 4)
                                                        wTermin1.CODLOJA = wCartao.CODLOJA
                                                        ' Commission applies only when both the card and the
                                                        ' product are flagged "S".
                                                        If wCartao.COMISSAO = "S" And wProduto.COMISSAO = "S" Then
                                                            wTermin1.COMISSAO = "S"
                                                        Else
                                                            wTermin1.COMISSAO = "N"
                                                        End If
                                                        wTermin1.COZA = wProduto.COZINHA
                                                        wTermin1.COZB = wProduto.COZINHE
                                                        wTermin1.COZC = wProduto.COZINHI
                                                        wTermin1.DEPART = wProduto.DEPART
                                                        wTermin1.FINALIDADE = wProduto.FINALIDADE
                                                        wTermin1.FISCAL = wProduto.FISCAL
                                                        wTermin1.FUNCIONAR = Operador
                                                        ' TimeString is "HH:mm:ss", so the first five
                                                        ' characters give hours and minutes.
                                                        wTermin1.HORA = Mid(TimeString, 1, 5)
                                                        wTermin1.IMPRA = wProduto.IMPRESSO
                                                        wTermin1.IMPRB = wProduto.IMPRESSE
                                                        wTermin1.IMPRC = wProduto.IMPRESSI
                                                        ' A kitchen print slot is marked "X" (pending) only
                                                        ' when the product is flagged for that kitchen and
                                                        ' has a printer name. Otherwise it is marked "N".
                                                        ' The next two lines apply the same rule to the
                                                        ' other two slots.
                                                        wTermin1.IMPRESSO = IIf(wProduto.COZINHA = "S" And wProduto.IMPRESSO.Length > 0, "X", "N")
                                                        wTermin1.IMPRESSE = IIf(wProduto.COZINHE = "S" And wProduto.IMPRESSE.Length > 0, "X", "N")
                                                        wTermin1.IMPRESSI = IIf(wProduto.COZINHI = "S" And wProduto.IMPRESSI.Length > 0, "X", "N")
                                                        wTermin1.MAIOR = wProduto.Maior
                                                        wTermin1.MESA = wCartao.CARTAO
                                                        wTermin1.NOMEPROD = mCstr(wProduto.NOME)
                                                        wTermin1.NOMEVENDED = NomeOperador
                                                        wTermin1.NroImpressao = "0"
                                                        wTermin1.OBS = ""
                                                        wTermin1.PROD = wProduto.CODIGO
                                                        wTermin1.QUANT = mCdec(RetornaValorFormatado(_Pedido.quantidade, False))
                                                        wTermin1.TIPO = "C"
                                                        wTermin1.USOIMP1 = "P"
                                                        wTermin1.USOIMP2 = "P"
                                                        ' The API sends a line total, so the unit price is
                                                        ' total divided by quantity. For example, valorTotal
                                                        ' 30 with quantidade 2 gives VALOR 15.
                                                        wTermin1.VALOR = (mCdec(RetornaValorFormatado(_Pedido.valorTotal, False)) / wTermin1.QUANT)
                                                        wTermin1.VALORREAL = wTermin1.VALOR
                                                        wTermin1.DESCONTO = ""
                                                        wTermin1.RecebidoAPIJimiRobo = "S"
                                                        wTermin1.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString

                                                        ' Quantities accumulate until they reach 0.96, and
                                                        ' then the next letter is used. For example,
                                                        ' quantity 0.5 keeps "A" with Total 0.5, while
                                                        ' quantity 1 assigns "A" and then advances indice to
                                                        ' 66 and resets Total.
                                                        Total += wTermin1.QUANT
                                                        wTermin1.INDICEAGRU = Chr(indice)
                                                        If Total >= 0.96 Then
                                                            indice += 1
                                                            Total = 0
                                                        End If
                                                        _Comanda = 0
                                                        ' InsereTermin1 returns the new record's number, and
                                                        ' zero means nothing was inserted. That number is
                                                        ' appended to the comma-separated list _Impressora,
                                                        ' which is what the kitchen print receives.
                                                        _Comanda = wTermin1.InsereTermin1(wTermin1, Nothing, True)
                                                        If _Comanda <> 0 Then
                                                            If _Impressora.Trim.Length > 0 Then
                                                                _Impressora += "," & _Comanda.ToString.Trim
                                                            Else
                                                                _Impressora = _Comanda.ToString.Trim
                                                            End If
                                                        End If
                                                        ' Printing and the grid row happen only when an
                                                        ' insert succeeded. The IFood log below is written
                                                        ' either way.
                                                        If _Impressora.Trim.Length > 0 Then
                                                            wTermin1.ImprimeProdutosCozinha(_Impressora)
                                                            DataGridView1.Rows.Add(False, "JimiRobo", "Integrado", _Impressora, "OK", " ", " ",
                                                                                   "OK", wCartao.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                                                                   _Comanda.ToString.Trim, " ", _Comanda.ToString.Trim, False, "T")
                                                            ' Moving CurrentCell to the new row scrolls the grid
                                                            ' to it, and Refresh repaints because the loop holds
                                                            ' the UI thread.
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If

                                                        ' The IFood record logs the integration with
                                                        ' situation and entry type "T". IdDelivery and Code
                                                        ' carry the inserted record numbers, which are empty
                                                        ' when the insert failed.
                                                        Dim wIFood As New IFood
                                                        wIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                        wIFood.Motivo = ""
                                                        ' CLng requires comanda to be numeric after
                                                        ' trimming; otherwise it throws and the Catch ends
                                                        ' the whole run.
                                                        wIFood.NumEntrega = CLng(_Pedido.comanda.Trim)
                                                        wIFood.PastaLeitura = ""
                                                        wIFood.Situacao = "T"
                                                        wIFood.IdEntrega = 0
                                                        wIFood.AppDelivery = "0"
                                                        wIFood.IdDelivery = _Impressora
                                                        wIFood.Code = _Impressora
                                                        wIFood.TipoLcto = "T"

                                                        wIFood.InsereIFood(wIFood)


                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The closing phase runs whenever the credentials are present, even if the fetch phase
            ' skipped its batch.
            If VIpPortaJimiRobo.Trim.Length > 0 And Module1.VClientTokenJimiRobo.Trim.Length > 0 Then
                Dim ListaMesas As New List(Of JimiRobo.Mesa)
                Dim wVendaJimiRobo As New JimiRobo.Funcoes
                ' Each returned Mesa supplies the table number sent to the server and the IdUData
                ' used to mark it closed locally.
                ListaMesas = wVendaJimiRobo.RetornaListaMesaParaFechamento()

                If ListaMesas.Count > 0 Then
                    For Each Mesa In ListaMesas
                        ' The table number is passed through ColocaZero with width 4 before being
                        ' placed in the Comanda query parameter.
                        Dim client As New RestClient(VIpPortaJimiRobo & "/robo/v3/fechapedidos?token=" & Module1.VClientTokenJimiRobo &
                                                     "&Comanda=" & ColocaZero(Mesa.NumeroMesa.Trim, 4))
                        Dim request As New RestRequest(Method.PUT)
                        ' Besides the query token, this call sends a Bearer header built from
                        ' VOiMenuToken, which is a separate credential.
                        request.AddHeader("Authorization", "Bearer " & Module1.VOiMenuToken)
                        Dim response As IRestResponse = client.Execute(request)

                        ' The local table is marked closed only after the server accepts the PUT.
                        ' A rejected request leaves it open, so it is listed again on the next
                        ' call.
                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                            If wVendaJimiRobo.AlteraParaMesaFechada(Mesa.IdUData) Then
                                DataGridView1.Rows.Add(False, "JimiRobo", "Fecha-Comanda", Mesa.NumeroMesa, "OK", " ", " ", "OK", Mesa.NumeroMesa,
                                       Now.ToShortDateString & " " & Now.ToShortTimeString, "",
                                       " ", " ", False, " ")
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                            Else
                                ' The server accepted the close but the local update failed, so
                                ' the row reports "Falha" while the remote side is already closed.
                                DataGridView1.Rows.Add(False, "JimiRobo", "Fecha-Comanda", Mesa.NumeroMesa, "Falha", " ", " ", "OK", Mesa.NumeroMesa,
                                       Now.ToShortDateString & " " & Now.ToShortTimeString, "",
                                       " ", " ", False, " ")
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                            End If
                        Else
                            ' A non-success status from the server is reported as "Falha", and no
                            ' local state changes.
                            DataGridView1.Rows.Add(False, "JimiRobo", "Fecha-Comanda", Mesa.NumeroMesa, "Falha", " ", " ", "OK", Mesa.NumeroMesa,
                                       Now.ToShortDateString & " " & Now.ToShortTimeString, "",
                                       " ", " ", False, " ")
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If

                    Next
                End If
            End If

        Catch ex As Exception
            ' Every exception from either phase lands here. Lines inserted before the failure stay
            ' in place, and the remaining orders and tables wait for the next call.
            DataGridRequisicao.Rows.Add("JimiRobo", Now.ToShortDateString & " " & Now.ToLongTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            ' All three cells of the error row are colored red so failures stand out from normal
            ' request entries.
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()

        End Try
    End Function

End Class
