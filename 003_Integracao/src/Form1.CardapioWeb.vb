' Integrates CardapioWeb delivery orders into the local delivery records, either from one order
' JSON passed in (manual path) or by polling the CardapioWeb partner API when a token is
' configured. Each order detail is deserialized into a DetalhePedido and mapped by
' RetornaEntregaCardapioWeb into an Entrega, its MovEntra items and a Clientes record. The order
' is then stored with InsereEntrega and shown in DataGridView1. On the polling path, an accepted
' order is also logged through IFood.InsereIFood and confirmed back to the API. Request outcomes
' go to DataGridRequisicao, and every step relies on DataGridView1.CurrentRow pointing at the row
' just added.
Imports System.Math
Imports System.Linq
Imports System.Net
Imports RestSharp
Imports System.Data.SqlTypes
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading.Thread
Imports System.IO
Imports InfoSoftGlobal

Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports System.Runtime.InteropServices
Imports System.Diagnostics.Eventing

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The function declares no return type and has no Return statement, so callers get Nothing.
    ''' Results are reported only through the two grids and the stored records.
    ''' </summary>
    Function ProcuraPedidosPendentesCardapioWeb(Optional ByVal ArqJSon As String = "")
        Try

            '************************************ PARA CARDAPIO WEB **********************************************************************************************

            Dim oCardapioWeb As New Integracao.CardapioWeb.funcoes

            ' A non-blank ArqJSon always takes the manual path, even when a token is configured,
            ' so no API call is made.
            If ArqJSon.Trim.Length > 0 Then

                ' The polling path writes each .Json file in append mode, so a file can hold
                ' several lines; only the first line is parsed. A newline at index 0 is not
                ' trimmed because the test is > 0.
                If ArqJSon.IndexOf(vbNewLine) > 0 Then
                    ' Mid is 1-based and IndexOf is 0-based, so Mid(s, 1, n) keeps exactly the n
                    ' characters before the newline. For example, a newline found at index 10
                    ' keeps characters 0 to 9.
                    ArqJSon = Mid(ArqJSon, 1, ArqJSon.IndexOf(vbNewLine))
                End If

                ' Malformed JSON throws into the Catch block. A literal null yields Nothing, and
                ' the method then ends without adding any row.
                Dim oCarPagDetalhePedido As Integracao.CardapioWeb.DetalhePedido = JsonConvert.DeserializeObject(Of Integracao.CardapioWeb.DetalhePedido)(ArqJSon)

                If oCarPagDetalhePedido IsNot Nothing Then

                    Dim xEntrega As New Entrega
                    Dim TIntensEntrega As New List(Of MovEntra)
                    Dim xCliente As New Clientes

                    ' Fills xEntrega, TIntensEntrega and xCliente in place. They must be new,
                    ' empty instances on each call.
                    oCardapioWeb.RetornaEntregaCardapioWeb(oCarPagDetalhePedido, xEntrega, TIntensEntrega, xCliente)


                    Dim NumEntrega As Long = 0
                    ' The call matches the polling call at 184 except for the fourth argument,
                    ' which is True here. NumEntrega is passed in and read afterwards as the sign
                    ' of success.
                    Dim IdEntrega As Long = xEntrega.InsereEntrega(xEntrega, NumEntrega, TIntensEntrega, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, True)

                    If NumEntrega > 0 Then

                        ' Copies the new id onto the delivery and its items, so ExibeEntrega and
                        ' later code see them linked to the stored record.
                        xEntrega.IDENTREGA = IdEntrega

                        For Each Moventrega In TIntensEntrega
                            Moventrega.id_entrega = IdEntrega
                        Next

                        ' The manual row puts "Integração Manual - " plus the order id in column
                        ' 13. It carries 15 values, and unlike the polling row it has no JSON
                        ' column.
                        DataGridView1.Rows.Add({False, "CardapioWeb", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, oCarPagDetalhePedido.id, " ",
                                           "Integração Manual - " & oCarPagDetalhePedido.id, IIf(xEntrega.RETIRARBALCAO = "S", True, False), "E"})

                        ' CurrentCell is moved to the new row first, because ExibeEntrega receives
                        ' CurrentRow.Index.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()

                        ExibeEntrega(Me.DataGridView1.CurrentRow.Index)
                    Else

                        ' IdEntrega is still whatever InsereEntrega returned, and it is shown
                        ' beside the failure markers.
                        DataGridView1.Rows.Add({False, "CardapioWeb", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, oCarPagDetalhePedido.id, " ", oCarPagDetalhePedido.id, False, " "})

                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)

                        Me.Refresh()

                    End If

                End If



            ElseIf VTokenCardapioWeb.Trim.Length > 0 Then

                ' Sets the process-wide security protocol before any HTTPS request. It affects
                ' every later ServicePointManager connection in the application.
                System.Net.ServicePointManager.SecurityProtocol = 3072

                Dim VClientRestCarPagDel As RestClient

                ' Only the exact text "Produçao" selects production. Any other ComboBox2 text,
                ' including an empty one, uses the sandbox host.
                If ComboBox2.Text = "Produçao" Then
                    VClientRestCarPagDel = New RestClient("https://integracao.cardapioweb.com/api/partner/v1/orders")
                Else
                    VClientRestCarPagDel = New RestClient("https://integracao.sandbox.cardapioweb.com/api/partner/v1/orders")
                End If

                Dim VRequestRestCarPagDel = New RestRequest(Method.GET)
                VRequestRestCarPagDel.AddHeader("Accept", "application/json")
                VRequestRestCarPagDel.AddHeader("X-API-KEY", VTokenCardapioWeb)

                ' DataNeemo.Text is read as dd/MM/yyyy: Mid(7,4) gives the year, Mid(4,2) the
                ' month and Mid(1,2) the day. These are joined as year-month-day, followed by "T",
                ' HoraNeemo.Text and a fixed -03:00 offset.
                VRequestRestCarPagDel.AddParameter("undefined", "status=confirmed&status=waiting_confirmation&updated_since=" & Mid(DataNeemo.Text, 7, 4) & "-" & Mid(DataNeemo.Text, 4, 2) & "-" & Mid(DataNeemo.Text, 1, 2) & "T" & HoraNeemo.Text & "-03:00")
                Dim VResponseRestCarPagDel As IRestResponse = VClientRestCarPagDel.Execute(VRequestRestCarPagDel)

                ' Only statuses 200 to 205 count as success. A successful empty list "[]" goes to
                ' the "no orders" branch at 297, and anything else goes to the failure branch at
                ' 305.
                If (VResponseRestCarPagDel.StatusCode >= 200 And VResponseRestCarPagDel.StatusCode <= 205) AndAlso VResponseRestCarPagDel.Content <> "[]" Then

                    DataGridRequisicao.Rows.Add({"CardapioWeb", Now.ToShortDateString & " " & Now.ToShortTimeString, "Sucesso na Requisição de Pedidos - " & VResponseRestCarPagDel.Content})


                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()

                    ' Only the list entries' ids are used. The full order is fetched again per id
                    ' at 113.
                    Dim oCarPagListaPedidos As List(Of Integracao.CardapioWeb.pedido) = JsonConvert.DeserializeObject(Of List(Of Integracao.CardapioWeb.pedido))(VResponseRestCarPagDel.Content)

                    If oCarPagListaPedidos IsNot Nothing Then

                        For Each oPedidoLCarPag As Integracao.CardapioWeb.pedido In oCarPagListaPedidos

                            Dim VClientRestCarPagDelDetalhe As RestClient

                            If ComboBox2.Text = "Produçao" Then
                                ' The detail request reuses the list entry's id untrimmed. The
                                ' file name at 132 uses the trimmed id.
                                VClientRestCarPagDelDetalhe = New RestClient("https://integracao.cardapioweb.com/api/partner/v1/orders/" & oPedidoLCarPag.id)
                            Else
                                VClientRestCarPagDelDetalhe = New RestClient("https://integracao.sandbox.cardapioweb.com/api/partner/v1/orders/" & oPedidoLCarPag.id)
                            End If

                            Dim VRequestRestCarPagDelDetalhe = New RestRequest(Method.GET)
                            VRequestRestCarPagDelDetalhe.AddHeader("Accept", "application/json")
                            VRequestRestCarPagDelDetalhe.AddHeader("X-API-KEY", VTokenCardapioWeb)

                            Dim VResponseRestCarPagDelDetalhe As IRestResponse = VClientRestCarPagDelDetalhe.Execute(VRequestRestCarPagDelDetalhe)
                            ' A failed detail request skips that order silently, with no grid row,
                            ' and the loop continues.
                            If (VResponseRestCarPagDelDetalhe.StatusCode >= 200 And VResponseRestCarPagDelDetalhe.StatusCode <= 205) Then

                                ' The "1" here matches the AppDelivery value stored at 211 and
                                ' 272. Orders already recorded under it are skipped before any
                                ' file, dialog or insert.
                                If Not PedidoJaProcessado(oPedidoLCarPag.id, "1", "", Nothing) Then

                                    If Not Directory.Exists(Application.StartupPath & "\CardapioWeb") Then
                                        Directory.CreateDirectory(Application.StartupPath & "\CardapioWeb")
                                    End If

                                    ' Checked again so the write is attempted only when the folder
                                    ' really exists after the create call.
                                    If Directory.Exists(Application.StartupPath & "\CardapioWeb") Then
                                        ' Append mode adds the full response as a new line each
                                        ' time the same id reaches this point.
                                        Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\CardapioWeb\" & oPedidoLCarPag.id.Trim & ".Json", True)
                                            writer.WriteLine(VResponseRestCarPagDelDetalhe.Content)
                                            writer.Close()
                                        End Using
                                    End If

                                    Dim oCarPagDetalhePedido As Integracao.CardapioWeb.DetalhePedido = JsonConvert.DeserializeObject(Of Integracao.CardapioWeb.DetalhePedido)(VResponseRestCarPagDelDetalhe.Content)

                                    If oCarPagDetalhePedido IsNot Nothing Then

                                        ' ArqJSon is replaced by the re-serialized DetalhePedido,
                                        ' not the raw response. That form goes into the grid's
                                        ' last column and into IFood.JSon.
                                        ArqJSon = JsonConvert.SerializeObject(oCarPagDetalhePedido)


                                        Dim xEntrega As New Entrega
                                        Dim TIntensEntrega As New List(Of MovEntra)
                                        Dim xCliente As New Clientes

                                        oCardapioWeb.RetornaEntregaCardapioWeb(oCarPagDetalhePedido, xEntrega, TIntensEntrega, xCliente)

                                        ' ShowDialog returns a DialogResult, and only OK counts
                                        ' as acceptance. Closing or
                                        ' cancelling the form takes the rejection branch.
                                        Dim R As Integer = 0
                                        ' Automatic approval skips the dialog entirely and treats
                                        ' the order as accepted.
                                        If AprovacaoAutomaticaIntegracao = True Then
                                            R = DialogResult.OK

                                        Else

                                            Dim FrmExibeP As New FrmExibePedido

                                            FrmExibeP.Text = "Pedido CardapioWeb Delivery"
                                            FrmExibeP.XEntrega = xEntrega
                                            FrmExibeP.TMoventra = TIntensEntrega
                                            FrmExibeP.XCliente = xCliente

                                            ' Stores 2296 and 2367 show the review dialog
                                            ' minimized and without an owner window. All other
                                            ' stores make it modal to this form.
                                            If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                FrmExibeP.WindowState = FormWindowState.Minimized
                                                R = FrmExibeP.ShowDialog()
                                            Else
                                                R = FrmExibeP.ShowDialog(Me)
                                            End If
                                            ' The dialog is disposed right after use. Its result
                                            ' is already held in R.
                                            FrmExibeP.Dispose()

                                        End If

                                        ' Stops any sound played through My.Computer.Audio,
                                        ' whether or not a dialog was shown.
                                        My.Computer.Audio.Stop()

                                        Dim NumEntrega As Long = 0
                                        ' On rejection both counters stay 0, and those zeros are
                                        ' what the rejection row and its IFood record carry.
                                        Dim IdEntrega As Long = 0

                                        If R = DialogResult.OK Then

                                            ' Inserted only after acceptance, so a rejected order
                                            ' never reaches InsereEntrega.
                                            IdEntrega = xEntrega.InsereEntrega(xEntrega, NumEntrega, TIntensEntrega, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, True)

                                            If NumEntrega > 0 Then

                                                xEntrega.IDENTREGA = IdEntrega

                                                For Each Moventrega In TIntensEntrega
                                                    Moventrega.id_entrega = IdEntrega
                                                Next

                                                ' The 16th value stores the re-serialized JSON
                                                ' alongside the usual status columns.
                                                DataGridView1.Rows.Add({False, "CardapioWeb", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, oCarPagDetalhePedido.id, " ", oCarPagDetalhePedido.id,
                                                                   IIf(xEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJSon})

                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Me.Refresh()

                                                ' Steps 203 to 240 all run after this and depend on
                                                ' CurrentRow still being the row added at 194.
                                                ExibeEntrega(Me.DataGridView1.CurrentRow.Index)


                                                ' Situacao "T" and TipoLcto "E" mark an accepted
                                                ' order. The rejection record at 264 uses "R" and
                                                ' sets neither TipoLcto nor JSon.
                                                Dim VlIFood As New IFood

                                                VlIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                VlIFood.Motivo = ""
                                                VlIFood.NumEntrega = NumEntrega
                                                VlIFood.PastaLeitura = ""
                                                VlIFood.Situacao = "T"
                                                VlIFood.IdEntrega = mCint(IdEntrega, 0)
                                                VlIFood.AppDelivery = "1"
                                                VlIFood.IdDelivery = oCarPagDetalhePedido.id
                                                VlIFood.Code = oCarPagDetalhePedido.id
                                                VlIFood.TipoLcto = "E"
                                                VlIFood.JSon = ArqJSon
                                                VlIFood.InsereIFood(VlIFood)

                                                ' The confirm POST runs only after the local
                                                ' delivery and IFood record exist. A failed confirm
                                                ' leaves them in place and only marks the row and
                                                ' logs the response.
                                                Dim VClientRestCarPagConfirma As New RestClient

                                                If ComboBox2.Text = "Produçao" Then
                                                    VClientRestCarPagConfirma = New RestClient("https://integracao.cardapioweb.com/api/partner/v1/orders/" & oPedidoLCarPag.id & "/confirm")
                                                Else
                                                    VClientRestCarPagConfirma = New RestClient("https://integracao.sandbox.cardapioweb.com/api/partner/v1/orders/" & oPedidoLCarPag.id & "/confirm")
                                                End If

                                                Dim VRequestRestCarPagConfirma = New RestRequest(Method.POST)
                                                VRequestRestCarPagConfirma.AddHeader("Accept", "application/json")
                                                VRequestRestCarPagConfirma.AddHeader("X-API-KEY", VTokenCardapioWeb)

                                                Dim VResponseRestCarPagConfirma As IRestResponse = VClientRestCarPagConfirma.Execute(VRequestRestCarPagConfirma)

                                                If (VResponseRestCarPagConfirma.StatusCode >= 200 And VResponseRestCarPagConfirma.StatusCode <= 205) Then

                                                    ' Uses CurrentRow, which still points at the row
                                                    ' added at 194.
                                                    DataGridView1.Rows(DataGridView1.CurrentRow.Index).Cells(2).Value = "Integrada"



                                                Else
                                                    DataGridView1.Rows(DataGridView1.CurrentRow.Index).DefaultCellStyle.BackColor = Color.Red
                                                    DataGridRequisicao.Rows.Add("CardapioWeb", Now.ToShortDateString & " " & Now.ToShortTimeString, "Confirm - Falha - " & VResponseRestCarPagConfirma.StatusCode & " - " & VResponseRestCarPagConfirma.Content)
                                                End If

                                            Else

                                                ' Reached when InsereEntrega returned NumEntrega 0.
                                                ' Nothing is logged through IFood and nothing is
                                                ' confirmed to the API.
                                                DataGridView1.Rows.Add({False, "CardapioWeb", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, oCarPagDetalhePedido.id, " ", oCarPagDetalhePedido.id, False, " "})

                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)

                                                Me.Refresh()

                                            End If


                                        Else

                                            ' The status columns say "OK", but the red background
                                            ' and "Rejeitada" mark a rejection. The ids are
                                            ' trimmed here, unlike in the accepted path.
                                            DataGridView1.Rows.Add({False, "CardapioWeb", "Rejeitada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, oCarPagDetalhePedido.id.Trim, " ", oCarPagDetalhePedido.id.Trim, False, " "})

                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                            ' CurrentCell is moved to the rejected row so that
                                            ' CancelarEntrega at 277 receives its index.
                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)

                                            Me.Refresh()

                                            Dim VlIFood As New IFood

                                            VlIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                            VlIFood.Motivo = ""
                                            VlIFood.NumEntrega = NumEntrega
                                            VlIFood.PastaLeitura = ""
                                            VlIFood.Situacao = "R"
                                            VlIFood.IdEntrega = IdEntrega
                                            VlIFood.AppDelivery = "1"
                                            VlIFood.IdDelivery = oCarPagDetalhePedido.id
                                            VlIFood.Code = oCarPagDetalhePedido.id
                                            VlIFood.InsereIFood(VlIFood)

                                            ' Runs after the IFood record with Situacao "R" is
                                            ' stored, using the fixed operator reason and source
                                            ' "CardapioWeb".
                                            CancelarEntrega(Me.DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "CardapioWeb", False, False, "")


                                        End If

                                    End If

                                End If

                            End If


                        Next


                    End If


                ElseIf (VResponseRestCarPagDel.StatusCode >= 200 And VResponseRestCarPagDel.StatusCode <= 205) Then

                    ' A 2xx response whose body is exactly "[]" lands here. Any other successful
                    ' body is parsed as a list.
                    DataGridRequisicao.Rows.Add({"CardapioWeb", Now.ToShortDateString & " " & Now.ToShortTimeString,
                                             "Sucesso na Requisição de Pedidos - Nenhum Pedido Encontrado"})

                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()

                Else

                    ' The failure entry shows only the response content, not the status code,
                    ' unlike the confirm failure at 240.
                    DataGridRequisicao.Rows.Add({"CardapioWeb", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha Na Requisição de Pedidos - " & VResponseRestCarPagDel.Content})

                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()

                End If

            Else

                ' Reached when there is neither a JSON argument nor a token. A red failure row
                ' reports the missing configuration.
                DataGridView1.Rows.Add({False, "CardapioWeb", "", "", "Falha", " ", " ", "Falha", "", Now.ToShortDateString & " " & Now.ToShortTimeString, "", "Informações Insuficientes na Configuração CardapioWeb", " ", False, " "})

                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)

                Me.Refresh()


                ' Runs the Button1 click handler as if the user had pressed it.
                Call Button1_Click(Button1, New System.EventArgs)


            End If

        Catch ex As Exception

            ' Any exception ends the whole call. On the polling path, orders not yet reached in
            ' the list are left for a later run.
            DataGridRequisicao.Rows.Add({"CardapioWeb", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - " & ex.Message})

            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

            Me.Refresh()

        End Try

    End Function

End Class
