' Event handlers of the main integration form. They move a selected delivery onto a
' table/consumption card, push a card's bill to the Goomer bill API, query IFoodMerchant store
' details, show stored order JSON and open configuration and log dialogs. Most handlers follow one
' pattern: Timer1 is switched off on entry and back on in Finally, so its periodic work does not
' run while the operator is being prompted, and Timer2 is on only while a MsgBox is open.
' Deliveries are read from DataGridView1 by column position: 0 is the selection checkbox, 1 the
' platform, 2 the status, 3 the delivery id, 11 a result text and 15 the JSON that Button21 shows.
' A transfer, manual or automatic, turns the delivery into Termin1 rows for the card through
' TransformaEntregaEmTermin1. It then marks the grid row "Transferida" and writes an IFood record
' with Situacao "A" through CancelarIFood.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Exigido pelo Windows Form Designer

    Private Sub Button17_Click(sender As Object, e As EventArgs) Handles Button17.Click
        ' Timer1 stays paused through both modal prompts and is re-enabled in Finally, whichever
        ' path the handler takes.
        Timer1.Enabled = False
        Try
            ' Counts checked rows in column 0. The transfer works on exactly one, so an x of 0 or
            ' more than 1 only produces a message further down.
            Dim I As Integer, x As Integer = 0
            For I = 0 To DataGridView1.Rows.Count - 1
                If DataGridView1.Rows(I).Cells(0).Value Then
                    x = x + 1
                End If
            Next
            If x = 1 Then
                ' XFrmSenha is cleared before the dialog so the check below sees only what this
                ' dialog leaves in it; the entry is read back from it after ShowDialog returns.
                XFrmSenha = ""
                Dim Senha As New FrmSenha
                Senha.Timer1.Enabled = True
                Senha.ShowDialog()
                'Valida Senha
                If mCstr(XFrmSenha).Trim.Length = 0 OrElse Not ValidaSenhaOperador(XFrmSenha, False, False, True) Then
                    Timer2.Enabled = True
                    MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                    Timer2.Enabled = False
                    ' Exit Sub inside Try still runs Finally, so Timer1 is restarted on this path
                    ' too.
                    Exit Sub
                End If
                Dim XSomenteNumero As String = ""
                Dim MRCartao As New Cartao
                ' The same dialog class is reused as a plain input box: a new instance with new
                ' titles and PasswordChar cleared, so the typed card number is visible.
                Senha = New FrmSenha
                Senha.Label1.Text = "Mesa/Cartão Consumo"
                Senha.TxSenha.PasswordChar = ""
                Senha.Text = "Digite o Numero da Mesa/Cartão de Consumo"
                Senha.Timer1.Enabled = True
                Senha.ShowDialog()
                ' The card is looked up only when TemNumeroESomenteNumero accepts the input.
                ' Otherwise MRCartao stays a new empty Cartao and the checks below report
                ' "Inexistente".
                If mCstr(XFrmSenha).Trim.Length > 0 Then
                    If TemNumeroESomenteNumero(XFrmSenha) Then
                        ' The transfer gets the digits in XSomenteNumero, while the lookup and the
                        ' equality check below use the raw XFrmSenha text.
                        XSomenteNumero = RetornaSomenteNumero(XFrmSenha)
                        MRCartao = MRCartao.RetornaCartao(XFrmSenha)
                    End If
                End If
                If mCstr(MRCartao.CARTAO).Trim.Length > 0 Then
                    ' The stored card code must equal the typed text after trimming, so a lookup
                    ' that returned a different card is treated as nonexistent.
                    If MRCartao.CARTAO.Trim = XFrmSenha.Trim Then
                        ' SITUAC "D" marks a deactivated card. Any other value, including empty,
                        ' is accepted.
                        If Not MRCartao.SITUAC = "D" Then
                            ' Continuar
                            For I = 0 To DataGridView1.Rows.Count - 1
                                'IFoodMerchant
                                If mCint(DataGridView1.Rows(I).Cells(3).Value.ToString, 0) > 0 And DataGridView1.Rows(I).Cells(0).Value And (DataGridView1.Rows(I).Cells(2).Value.ToString.ToUpper = "CONFIRMADA" Or DataGridView1.Rows(I).Cells(2).Value.ToString.ToUpper = "INTEGRADA" Or DataGridView1.Rows(I).Cells(2).Value.ToString.ToUpper = "IMPORTADA") Then
                                    ' This branch is reached for a checked row with a positive
                                    ' delivery id in column 3 and status CONFIRMADA, INTEGRADA or
                                    ' IMPORTADA.
                                    Dim MRTermin1 = New Termin1
                                    Dim XMensagem As String = ""
                                    ' Receives the delivery id, the card digits, XMensagem and the
                                    ' upper-cased platform from column 1. The failure text shown
                                    ' in the Else branch is read from XMensagem.
                                    If MRTermin1.TransformaEntregaEmTermin1(DataGridView1.Rows(I).Cells(3).Value.ToString, XSomenteNumero, XMensagem, DataGridView1.Rows(I).Cells(1).Value.ToString.ToUpper) Then
                                        ' The grid row is updated before the IFood record is
                                        ' written, so if CancelarIFood throws, the row already
                                        ' shows Transferida and the exception reaches the Catch
                                        ' message.
                                        DataGridView1.Rows(I).Cells(2).Value = "Transferida"
                                        DataGridView1.Rows(I).Cells(11).Value = "Transferido Para Mesa/Cartao: " & XSomenteNumero
                                        'Libera Para Entrega(Cliente/Delivery)
                                        Dim MRIFood = New IFood With {
                                            .IdEntrega = DataGridView1.Rows(I).Cells(3).Value,
                                            .Situacao = "A", 'Cancelada Pelo Sistema
                                            .DataEfetivacao = Now.ToShortDateString,
                                            .Motivo = "Transferido Para Mesa/Cartao: " & XSomenteNumero
                                        }
                                        ' Writes the delivery with Situacao "A" and the transfer
                                        ' text as its reason. IdEntrega takes the raw cell value
                                        ' here.
                                        MRIFood.CancelarIFood(MRIFood)
                                        Timer2.Enabled = True
                                        MsgBox("Operação Efetuada Com Sucesso", MsgBoxStyle.Information)
                                        Timer2.Enabled = False
                                    Else
                                        Timer2.Enabled = True
                                        MsgBox(XMensagem & ". Nenhuma Operação Executada", MsgBoxStyle.Critical)
                                        Timer2.Enabled = False
                                    End If

                                    ' Only one qualifying row is processed: it is unchecked and
                                    ' the loop ends, whether or not the transfer succeeded.
                                    DataGridView1.Rows(I).Cells(0).Value = False
                                    Exit For
                                ElseIf DataGridView1.Rows(I).Cells(0).Value And Not (DataGridView1.Rows(I).Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" And DataGridView1.Rows(I).Cells(2).Value.ToString.ToUpper = "CONFIRMADA" Or Not (DataGridView1.Rows(I).Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT") And DataGridView1.Rows(I).Cells(2).Value.ToString.ToUpper = "INTEGRADA") Then
                                    Timer2.Enabled = True
                                    MsgBox("Esta Operação Requer Entrega Integrada ou Entrega IFoodMerchant Confirmada. Nenhuma Operação Executada", MsgBoxStyle.Critical)
                                    Timer2.Enabled = False
                                End If
                                ' Each visited row is unchecked, so a row rejected above loses its
                                ' selection and must be checked again.
                                DataGridView1.Rows(I).Cells(0).Value = False
                            Next

                        Else
                            Timer2.Enabled = True
                            MsgBox("Cartão/Mesa Desativado", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If

                    Else
                        Timer2.Enabled = True
                        MsgBox("Cartão/Mesa Inexistente", MsgBoxStyle.Critical)
                        Timer2.Enabled = False
                    End If
                Else
                    Timer2.Enabled = True
                    MsgBox("Cartão/Mesa Inexistente", MsgBoxStyle.Critical)
                    Timer2.Enabled = False
                End If
            ElseIf x = 0 Then
                Timer2.Enabled = True
                MsgBox("Nenhuma Entrega Selecionada", MsgBoxStyle.Information)
                Timer2.Enabled = False
            ElseIf x > 1 Then
                Timer2.Enabled = True
                MsgBox("Somente 1 (Uma) Entrega Pode Ser Selecionada Para Esta Operação", MsgBoxStyle.Information)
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

    ''' <summary>
    ''' Sends the current items of a table/card as a bill to the Goomer integration API. Only the
    ''' typed card number is used; no grid selection is involved.
    ''' </summary>
    Private Sub Button18_Click(sender As Object, e As EventArgs) Handles Button18.Click
        Timer1.Enabled = False
        Try
            Dim XSomenteNumero As String = ""
            Dim MRCartao As New Cartao
            ' Uses the same numeric prompt as the transfer, but with no operator password step
            ' before it.
            Dim Senha As New FrmSenha
            Senha.Label1.Text = "Mesa/Cartão Consumo"
            Senha.TxSenha.PasswordChar = ""
            Senha.Text = "Digite o Numero da Mesa/Cartão de Consumo"
            Senha.Timer1.Enabled = True
            Senha.ShowDialog()
            If mCstr(XFrmSenha).Trim.Length > 0 Then
                If TemNumeroESomenteNumero(XFrmSenha) Then
                    XSomenteNumero = RetornaSomenteNumero(XFrmSenha)
                    MRCartao = MRCartao.RetornaCartao(XFrmSenha)
                End If
            End If
            If mCstr(MRCartao.CARTAO).Trim.Length > 0 Then
                If MRCartao.CARTAO.Trim = XFrmSenha.Trim Then
                    If Not MRCartao.SITUAC = "D" Then
                        ' Only the "Goomer" platform is handled; any other ComboBox4 text gives
                        ' "Nenhuma Plataforma Selecionada".
                        If ComboBox4.Text = "Goomer" Then
                            Dim XTermin1 As New Termin1
                            ' Loads the card's Termin1 item rows by card number. A Nothing result
                            ' yields a bill with no products and zero totals.
                            Dim MRTermin1 As List(Of Termin1) = XTermin1.RetornaListaTermin1("", XSomenteNumero, Nothing, False, False)
                            Dim MRBill As New Goomer.Bill
                            ' discount is fixed at "0" and externalId is left empty for every
                            ' bill.
                            MRBill.discount = "0"
                            MRBill.externalId = ""
                            Dim VServico As Double = 0
                            Dim VSubTotal As Double = 0
                            Dim MRProductList As New List(Of Goomer.Product)
                            ' Products and subtotal are always gathered. Service is added only
                            ' when the card itself has COMISSAO "S".
                            If MRTermin1 IsNot Nothing Then
                                For Each MRTermin1IT As Termin1 In MRTermin1
                                    'Ex. Se 10% Item=10 Se 11% Item=11
                                    If MRCartao.COMISSAO = "S" And MRTermin1IT.COMISSAO = "S" Then
                                        ' Service per item is QUANT × VALOR × Item/100, where Item
                                        ' is the card's percentage. Example: Item 10 with two
                                        ' units at 15.00 gives a subtotal of 30.00 and a service
                                        ' of 3.00.
                                        VServico = VServico + (MRTermin1IT.QUANT * MRTermin1IT.VALOR * (MRCartao.Item / 100))
                                    End If
                                    ' The subtotal includes every item, whether or not it bears
                                    ' service.
                                    VSubTotal = VSubTotal + (MRTermin1IT.QUANT * MRTermin1IT.VALOR)
                                    Dim MRProduct As New Goomer.Product
                                    ' Each item becomes one Product with its code as text, its
                                    ' unit price and its quantity; type is always "Default".
                                    MRProduct.code = MRTermin1IT.PROD.ToString
                                    MRProduct.name = MRTermin1IT.NOMEPROD
                                    MRProduct.price = MRTermin1IT.VALOR
                                    MRProduct.quantity = MRTermin1IT.QUANT
                                    MRProduct.type = "Default"
                                    MRProductList.Add(MRProduct)
                                Next
                            End If
                            MRBill.service = VServico.ToString
                            ' When CONTA is "*" and SITUAC is not "D", the status is IN_PAYMENT.
                            ' Otherwise "A" gives AVAILABLE and "U" gives CONSUMING. Any other
                            ' SITUAC with CONTA not "*" leaves status unset.
                            If MRCartao.SITUAC = "D" Then
                                MRBill.status = "CLOSED"
                            ElseIf MRCartao.SITUAC = "A" And Not MRCartao.CONTA = "*" Then
                                MRBill.status = "AVAILABLE"
                            ElseIf MRCartao.SITUAC = "U" And Not MRCartao.CONTA = "*" Then
                                MRBill.status = "CONSUMING"
                            ElseIf MRCartao.CONTA = "*" Then
                                MRBill.status = "IN_PAYMENT"
                            End If
                            MRBill.subtotal = VSubTotal
                            ' Total is subtotal plus service, 30.00 + 3.00 = 33.00 in the example
                            ' above. Subtotal and total are numbers, while service and discount
                            ' are sent as strings.
                            MRBill.total = VSubTotal + VServico
                            MRBill.products = MRProductList
                            ' When AutorizaTokenGoomer returns False, nothing is sent and no
                            ' message is shown.
                            If AutorizaTokenGoomer() Then
                                Dim VUrl As RestClient
                                ' ComboBox2 "Produçao" selects the production host; any other text
                                ' selects the other host.
                                If ComboBox2.Text = "Produçao" Then
                                    VUrl = New RestClient($"https://api-integration.goomer.app/bills/v1/update")
                                Else
                                    VUrl = New RestClient($"https://api-integration.goomer.ninja/bills/v1/update")
                                End If
                                Dim request As New RestRequest(Method.POST)
                                ' The token in XRetornoToken is sent as the x-api-key header, and
                                ' the bill, serialized with Json.NET, is the raw JSON body.
                                request.AddHeader("x-api-key", XRetornoToken.authToken)
                                request.AddParameter("application/json", JsonConvert.SerializeObject(MRBill), ParameterType.RequestBody)
                                Dim response As IRestResponse = VUrl.Execute(request)
                                ' Any status from 200 through 205 counts as success.
                                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                    Timer2.Enabled = True
                                    MsgBox("Operação Efetuada Com Sucesso")
                                    Timer2.Enabled = False
                                ElseIf response.StatusCode = Net.HttpStatusCode.Unauthorized Then
                                    ' On 401 the stored token is blanked and no message is shown.
                                    ' The bill is not resent in this call.
                                    XRetornoToken.authToken = ""
                                Else
                                    Timer2.Enabled = True
                                    MsgBox("Nenhuma Operação Realizada", MsgBoxStyle.Critical)
                                    Timer2.Enabled = False
                                End If
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Nenhuma Plataforma Selecionada", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    Else
                        Timer2.Enabled = True
                        MsgBox("Cartão/Mesa Desativado", MsgBoxStyle.Critical)
                        Timer2.Enabled = False
                    End If
                Else
                    Timer2.Enabled = True
                    MsgBox("Cartão/Mesa Inexistente", MsgBoxStyle.Critical)
                    Timer2.Enabled = False
                End If
            Else
                Timer2.Enabled = True
                MsgBox("Cartão/Mesa Inexistente", MsgBoxStyle.Critical)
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

    ''' <summary>
    ''' Runs ExecutarExpedicao over the grid's deliveries. After the call, VFuncao is shown as the
    ''' success text and XMsg as the failure text.
    ''' </summary>
    Private Sub Button19_Click(sender As Object, e As EventArgs) Handles Button19.Click
        Timer1.Enabled = False
        Dim VFuncao As String = ""
        Dim XMsg As String = ""
        Try
            If DataGridView1.Rows.Count > 0 Then
                ' Timer2 is on from before the call until the message closes, not only around the
                ' MsgBox as in the other handlers.
                Timer2.Enabled = True
                If ExecutarExpedicao(0, VFuncao, XMsg) Then
                    MsgBox(VFuncao, MsgBoxStyle.Information)
                    Timer2.Enabled = False
                Else
                    MsgBox(XMsg, MsgBoxStyle.Critical)
                    Timer2.Enabled = False
                End If
            Else
                Timer2.Enabled = True
                MsgBox("Nenhuma Entrega Existente Para Esta Operação", MsgBoxStyle.Critical)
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

    ''' <summary>
    ''' Timer1 is paused only while the modal log viewer is open.
    ''' </summary>
    Private Sub LogOperacionalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogOperacionalToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim MRFrmLogOperacional As New FrmLogOperacional
        MRFrmLogOperacional.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub PedidosIntegradosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PedidosIntegradosToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim MRPedidosIntegrados As New FrmPedidosIntegrados
        MRPedidosIntegrados.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' An empty DataError handler stops the DataGridView from showing its default error dialog, so
    ''' cell formatting and parsing errors in this grid are ignored.
    ''' </summary>
    Private Sub DataGridRequisicao_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridRequisicao.DataError

    End Sub

    Private Sub ComboEntregador_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboEntregador.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Queries IFoodMerchant for the store whose id is in ComboBox5 and appends the raw reply to
    ''' DataGridRequisicao.
    ''' </summary>
    Private Sub Button20_Click(sender As Object, e As EventArgs) Handles Button20.Click
        Timer1.Enabled = False
        Try
            ' ComboBox1 picks the platform; "IFoodMerchant" is the only one handled here.
            If ComboBox1.Text = "IFoodMerchant" Then
                'IFoodMerchant
                If ComboBox5.Text.Trim.Length > 0 Then
                    Dim XIFoodMerchant = New IFoodMerchantAPI.Funcoes
                    ' RetornaTokenIFoodMerchant fills XTokenIFoodMerchant, whose accessToken goes
                    ' into the Bearer header below. If it returns False, nothing else happens.
                    If XIFoodMerchant.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "") Then
                        Dim VUrl As New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & ComboBox5.Text.Trim)
                        Dim request As New RestRequest(Method.GET)
                        request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                        request.AddHeader("accept", "application/json")
                        Dim response As IRestResponse = VUrl.Execute(request)
                        ' Only a status from 200 through 205 adds a row. Other statuses, and an
                        ' empty store id, end without any message.
                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                            ' Row columns are the platform, the date and time of the request, and
                            ' a text holding the store id and the full response body.
                            DataGridRequisicao.Rows.Add("IFoodMerchant", Date.Now.ToShortDateString & " " & Date.Now.ToLongTimeString, "Loja - IdLoja: " & ComboBox5.Text.Trim & " Detalhes: " & response.Content)
                            ' Moving CurrentCell to the new last row scrolls it into view, and
                            ' Refresh repaints before the handler returns.
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Refresh()
                        End If
                    End If
                End If
            Else
                Timer2.Enabled = True
                MsgBox("Nenhuma Plataforma Selecionada. Nenhuma Operação Realizada", MsgBoxStyle.Critical)
                Timer2.Enabled = False
            End If
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens the JSON of the first checked row whose column 15 is not blank. Checked rows with
    ''' blank JSON are skipped, and checked rows after the first match are ignored.
    ''' </summary>
    Private Sub Button21_Click(sender As Object, e As EventArgs) Handles Button21.Click
        Timer1.Enabled = False
        Try
            If DataGridView1.Rows.Count > 0 Then
                Dim I As Integer
                For I = 0 To DataGridView1.Rows.Count - 1
                    'IFoodMerchant
                    If DataGridView1.Rows(I).Cells(0).Value Then
                        If DataGridView1.Rows(I).Cells(15).Value.ToString.Trim.Length > 0 Then
                            Dim MRFrmVisualizaJson As New FrmVisualizaJson
                            MRFrmVisualizaJson.Json = DataGridView1.Rows(I).Cells(15).Value
                            MRFrmVisualizaJson.ShowDialog(Me)
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Unlike the other handlers, Timer2 is not enabled around this message.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    Private Sub JimiRoboToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles JimiRoboToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim MRFrmConfigJimiRobo As New FrmConfigJimiRobo
        MRFrmConfigJimiRobo.ShowDialog()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Moves delivery row Ind onto the next usable table/card in a configured number range,
    ''' rotating through the range across calls. It is declared without As, so it returns Object,
    ''' and since nothing is assigned the caller gets Nothing; failures reach the caller only as
    ''' exceptions.
    ''' </summary>
    Public Function TransferenciaAutomaticaParaMesaCartao(Ind As Integer)
        Try
            ' Requires the flag to be "S" and both range ends to be greater than zero; otherwise
            ' the call does nothing.
            If VTransferenciaAutomaticaEntregaParaMesaCartao = "S" And VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega > 0 And VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega > 0 Then
                If Ind >= 0 Then
                    ' Accepts the same three statuses as the manual transfer, but makes no
                    ' platform check.
                    If DataGridView1.Rows(Ind).Cells(2).Value.ToString.ToUpper = "CONFIRMADA" Or DataGridView1.Rows(Ind).Cells(2).Value.ToString.ToUpper = "INTEGRADA" Or DataGridView1.Rows(Ind).Cells(2).Value.ToString.ToUpper = "IMPORTADA" Then
                        Dim XTermin1 As New Termin1
                        ' A current number of 0 means none has been used yet, so the range start
                        ' is taken. Otherwise the current number is read back through Termin1.
                        If VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega = 0 Then
                            VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega = VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega
                        Else
                            VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega = XTermin1.RetornaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega
                        End If
                        ' Skips card numbers that return no card or a deactivated ("D") card,
                        ' advancing the stored counter each time. The loop ends when a usable
                        ' card is found, or leaves without transferring once the whole range
                        ' has been tried.
                        Dim XTentativas As Integer = 0
                        Do While True
                            Dim MRCartao As New Cartao
                            MRCartao = MRCartao.RetornaCartao(VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega)
                            If MRCartao.CARTAO.Trim.Length = 0 Or MRCartao.SITUAC = "D" Then
                                XTentativas = XTentativas + 1
                                ' Example: a range of 101 to 110 gives a limit of 10, so Exit
                                ' Function happens on the eleventh unusable lookup. Math.Abs gives
                                ' the same count when the ends are reversed.
                                If XTentativas > Math.Abs(VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega - VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega) + 1 Then
                                    Exit Function
                                End If
                                ' After advancing, the number is read back from Termin1 rather
                                ' than computed here, so the wrap-around rule stays inside
                                ' AvancaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega.
                                XTermin1.AvancaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega(VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega, VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega, VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega)
                                VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega = XTermin1.RetornaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega
                            Else
                                Exit Do
                            End If
                        Loop
                        Dim XMensagem As String = ""
                        ' The card number is passed as the second argument, and the platform comes
                        ' from column 1, upper-cased.
                        If XTermin1.TransformaEntregaEmTermin1(DataGridView1.Rows(Ind).Cells(3).Value.ToString, VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega, XMensagem, DataGridView1.Rows(Ind).Cells(1).Value.ToString.ToUpper) Then
                            ' The counter advances only after a successful transfer, so a failed
                            ' transfer leaves the same card for the next delivery.
                            XTermin1.AvancaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega(VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega, VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega, VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega)
                            DataGridView1.Rows(Ind).Cells(2).Value = "Transferida"
                            DataGridView1.Rows(Ind).Cells(11).Value = "Transferido Para Mesa/Cartao: " & VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega.ToString.Trim
                            'Libera Para Entrega(Cliente/Delivery)
                            Dim MRIFood = New IFood With {
                                .IdEntrega = mCint(DataGridView1.Rows(Ind).Cells(3).Value, 0),
                                .Situacao = "A", 'Cancelada Pelo Sistema
                                .DataEfetivacao = Now.ToShortDateString,
                                .Motivo = "Transferido Para Mesa/Cartao: " & VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega.ToString
                            }
                            MRIFood.CancelarIFood(MRIFood)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The full exception text, stack trace included, goes to the operational log. The
            ' exception rethrown to the caller carries only the message.
            Dim XMensagem As String = ex.ToString
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "TransferenciaAutomaticaParaMesaCartao", 1, "Exception", " ", "Exception - Catch - " & XMensagem, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New System.Exception(ex.Message)
        End Try
    End Function

    Private Sub CardapioWebToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CardapioWebToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim MRFrmConfigCardapioWeb As New FrmConfigCardapioWeb
        MRFrmConfigCardapioWeb.ShowDialog()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Every Produto row with a NULL or empty time-window field gets 00:00 as its start and 23:59
    ''' as its end. Values already present are kept, so running the update again changes nothing
    ''' further.
    ''' </summary>
    Private Sub CorreçoesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CorreçoesToolStripMenuItem.Click
        Dim MRSqlCommand As New SqlCommand
        Try
            MRSqlCommand.CommandText = "Update Produto set HorarioInicial1=Case When IsNull(HorarioInicial1,'')='' Then '00:00' Else HorarioInicial1 End,HorarioFinal1=Case When IsNull(HorarioFinal1,'')='' Then '23:59' Else HorarioFinal1 End,HorarioInicial2=Case When IsNull(HorarioInicial2,'')='' Then '00:00' Else HorarioInicial2 End,HorarioFinal2=Case When IsNull(HorarioFinal2,'')='' Then '23:59' Else HorarioFinal2 End"
            ' The connection string comes from ConexaoTaltatix but is opened with the SqlClient provider,
            ' so it must be a SQL Server connection string.
            MRSqlCommand.Connection = New SqlConnection(ConexaoTaltatix)
            MRSqlCommand.Connection.Open()
            MRSqlCommand.ExecuteNonQuery()
            MsgBox("Operação Executada Com Sucesso", MsgBoxStyle.Information)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Closes the connection whether the update succeeded or failed.
            If MRSqlCommand.Connection.State <> ConnectionState.Closed Then MRSqlCommand.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Both Click and RowEnter call ExibeEntrega, so a click on the row that is already current
    ''' still refreshes its details even though RowEnter does not fire.
    ''' </summary>
    Private Sub DataGridView1_Click(sender As Object, e As EventArgs) Handles DataGridView1.Click
        If DataGridView1.Rows.Count > 0 Then
            ExibeEntrega(DataGridView1.CurrentRow.Index)
        End If
    End Sub

    ''' <summary>
    ''' As with DataGridRequisicao, the empty handler suppresses the grid's default error dialog.
    ''' </summary>
    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError

    End Sub

    Private Sub DataGridView1_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        Dim Ind As Integer = e.RowIndex
        ' The guard keeps negative row indexes away from ExibeEntrega.
        If Ind >= 0 Then
            ExibeEntrega(Ind)
        End If
    End Sub

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components holds the designer-created components. MyBase.Dispose runs in Finally, so
        ' base cleanup happens even if disposing them throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
