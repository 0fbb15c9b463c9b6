' Reconciles each order row in DataGridView1 with its local delivery record (Entrega) and its
' IFood record. For each row it calls CancelarEntrega, IniciarProducao, ExpedirEntrega or
' FinalizarEntrega as the state calls for, and writes a failure text into column 11 when a call
' returns False. The grid row index is the shared key: it is passed to those methods and stored in
' queued NotificarExpedicaoAppLogistica items so the second phase can find the row again. That
' phase asks Foody Delivery about each queued order. For those it reports as dispatched or ongoing
' with a courier, it notifies the order's platform when flagged, then marks the delivery as
' dispatched locally with a courier id taken from ComboEntregador. Nothing runs unless
' FonteDeIntegracao passes the character check at the top.
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp
Imports Integracao.FoodyDelivery


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and works only on form state: the grid, ComboEntregador, the notification
    ''' switches and VTokenFoodyDelivery.
    ''' </summary>
    Public Function ProcuraEntregasParaCancelarExpedirFinalizar()

        Dim m As Integer = 0
        Dim vEhTokenItajai As Boolean = False
        ' The flag turns True as soon as one character of the trimmed FonteDeIntegracao is in the
        ' fixed set. For example, "  a1" trims to "a1": "a" is not found because the match is
        ' case-sensitive, then "1" is found, so the loop exits with True. An empty or all-blank
        ' value never enters the loop, so the flag stays False and the method does nothing.
        For m = 1 To Len(Trim(FonteDeIntegracao))
            If "123456789ABCDEFGHIJKLMNOPQRSTUVXYZ".IndexOf(Mid(Trim(FonteDeIntegracao), m, 1)) >= 0 Then
                vEhTokenItajai = True
                Exit For
            Else
                vEhTokenItajai = False
            End If
        Next

        If vEhTokenItajai = True Then
            ' Filled during the row loop and read only after it, so every Foody Delivery request
            ' happens after all rows have been scanned.
            Dim vNotificarExpedicaoAppLogistica As New List(Of NotificarExpedicaoAppLogistica)

            Dim i As Integer
            ' Each row passes through three independent blocks keyed on the status text in column
            ' 2. Rows in any other status are left untouched.
            For i = 0 To DataGridView1.Rows.Count - 1

                ' Covers rows not yet dispatched. Column 8 must convert through mCint to a value
                ' above zero, so rows without that number are skipped entirely.
                If (DataGridView1.Rows(i).Cells(2).Value = "Integrada" Or
                            DataGridView1.Rows(i).Cells(2).Value = "Confirmada" Or
                            DataGridView1.Rows(i).Cells(2).Value = "Logistica") And mCint(DataGridView1.Rows(i).Cells(8).Value, 0) > 0 Then

                    Dim vIfood As New IFood
                    ' The IFood record is looked up by column 10 and the delivery by column 3.
                    ' Both lookups must return an object with a positive id before any action is
                    ' taken.
                    vIfood = vIfood.RetornaIFood("", DataGridView1.Rows(i).Cells(10).Value, "", "", "")

                    If vIfood IsNot Nothing Then

                        If mCint(vIfood.IdEntrega, 0) > 0 Then
                            Dim objEntrega As New Entrega

                            objEntrega = objEntrega.RetornaEntrega(DataGridView1.Rows(i).Cells(3).Value, 0, Nothing, "")

                            If objEntrega IsNot Nothing Then
                                If objEntrega.IDENTREGA > 0 Then

                                    ' Rows already in "Logistica" skip the status-sync actions and
                                    ' go straight to the notification queue below.
                                    If DataGridView1.Rows(i).Cells(2).Value <> "Logistica" Then
                                        ' Cancels only while the IFood side is not yet marked
                                        ' cancelled, in either Situacao "C" or Cancelada "S". Once
                                        ' that is recorded, the condition fails and later passes
                                        ' do not cancel again. Deliveries with TIPO "T" are never
                                        ' cancelled here.
                                        If objEntrega.BAIXA = "C" And objEntrega.TIPO <> "T" And vIfood.Situacao <> "C" And vIfood.Cancelada <> "S" Then
                                            If CancelarEntrega(i, "Cancelado Pelo PDV", DataGridView1.Rows(i).Cells(1).Value, True, True, "") = False Then
                                                DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Cancelar Pelo PDV"
                                            End If
                                        End If

                                        ' Production is started only for deliveries not dispatched
                                        ' locally whose IFood Situacao is none of "C", "E" or "P",
                                        ' and only when VerificaSeIniciouProducao returns True.
                                        ' The call receives columns 10, 1, 8 and 3.
                                        If objEntrega.Expedido <> "S" And vIfood.Situacao <> "C" And vIfood.Situacao <> "E" And vIfood.Situacao <> "P" Then
                                            If VerificaSeIniciouProducao(objEntrega.NUMERO) Then
                                                If IniciarProducao(DataGridView1.Rows(i).Cells(10).Value, DataGridView1.Rows(i).Cells(1).Value, DataGridView1.Rows(i).Cells(8).Value, DataGridView1.Rows(i).Cells(3).Value) = False Then
                                                    DataGridView1.Rows(i).Cells(11).Value = "Falha ao Iniciar a Produção Pelo PDV"
                                                End If
                                            End If
                                        End If

                                        ' Pushes a local dispatch to the platform when Expedido is
                                        ' "S" locally but the IFood record is not yet Expedida and
                                        ' is neither cancelled nor in "E".
                                        If objEntrega.Expedido = "S" And vIfood.Situacao <> "C" And vIfood.Situacao <> "E" And
                                                    vIfood.Expedida <> "S" Then
                                            If ExpedirEntrega(i, DataGridView1.Rows(i).Cells(1).Value, "ProcuraEntregasParaCancelarExpedirFinalizar",
                                                            0, mCint(DataGridView1.Rows(i).Cells(3).Value, 0), "") = False Then
                                                DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Expedir Pelo PDV"
                                            End If
                                        End If

                                        ' For BAIXA "P": Situacao "T" with neither side dispatched
                                        ' triggers a dispatch, and Situacao "E" not yet Finalizada
                                        ' triggers finalisation. Both checks use the objects
                                        ' fetched above.
                                        If objEntrega.BAIXA = "P" Then
                                            If vIfood.Situacao = "T" And vIfood.Expedida <> "S" And objEntrega.Expedido <> "S" Then
                                                If ExpedirEntrega(i, DataGridView1.Rows(i).Cells(1).Value, "ProcuraEntregasParaCancelarExpedirFinalizar",
                                                        0, mCint(DataGridView1.Rows(i).Cells(3).Value, 0), "") = False Then
                                                    DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Expedir Pelo PDV"
                                                End If
                                            End If

                                            If vIfood.Situacao = "E" And vIfood.Finalizada <> "S" Then
                                                If FinalizarEntrega(i, DataGridView1.Rows(i).Cells(1).Value) = False Then
                                                    DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Finalizar Pelo PDV"
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' This repeats the condition that opened the block, so every
                                    ' row that gets this far can be queued, including "Logistica"
                                    ' rows.
                                    If (DataGridView1.Rows(i).Cells(2).Value = "Integrada" Or
                                            DataGridView1.Rows(i).Cells(2).Value = "Confirmada" Or
                                            DataGridView1.Rows(i).Cells(2).Value = "Logistica") Then

                                        Dim vNotificarItem As New NotificarExpedicaoAppLogistica
                                        ' Neemo and IFoodMerchant are queued only when their
                                        ' notification setting is on. These items take the Foody Delivery UId.
                                        If DataGridView1.Rows(i).Cells(1).Value = "Neemo" And VNotificarNeemoExpedicaoAppLogistica Then
                                            vNotificarItem.AlterarParaExpedidoNoTaltatix = True
                                            vNotificarItem.NotificarPlataformaDaExpedicao = True
                                            vNotificarItem.Indice = i
                                            vNotificarItem.Numero = DataGridView1.Rows(i).Cells(8).Value
                                            vNotificarItem.PlataformaDoPedido = "Neemo"
                                            vNotificarItem.UId = objEntrega.UIdFoodDelivery
                                            vNotificarItem.NomeEntregador = objEntrega.NomeEntregador
                                            ' AppLogistica is only set when a Foody Delivery token
                                            ' exists. Without a token the item is still queued,
                                            ' but the filter in the second phase ignores it.
                                            If VTokenFoodyDelivery.Length > 0 Then
                                                vNotificarItem.AppLogistica = "Foody Delivery"
                                            End If
                                            vNotificarExpedicaoAppLogistica.Add(vNotificarItem)

                                        ElseIf DataGridView1.Rows(i).Cells(1).Value = "IFoodMerchant" And VNotificarIFoodMerchantExpedicaoAppLogistica Then
                                            vNotificarItem.AlterarParaExpedidoNoTaltatix = True
                                            vNotificarItem.NotificarPlataformaDaExpedicao = True
                                            vNotificarItem.Indice = i
                                            vNotificarItem.Numero = DataGridView1.Rows(i).Cells(8).Value
                                            vNotificarItem.PlataformaDoPedido = "IFoodMerchant"
                                            vNotificarItem.UId = objEntrega.UIdFoodDelivery
                                            vNotificarItem.NomeEntregador = objEntrega.NomeEntregador
                                            If VTokenFoodyDelivery.Length > 0 Then
                                                vNotificarItem.AppLogistica = "Foody Delivery"
                                            End If
                                            vNotificarExpedicaoAppLogistica.Add(vNotificarItem)

                                        ElseIf DataGridView1.Rows(i).Cells(1).Value = "Foody Delivery" And
                                                   objEntrega.Expedido <> "S" And objEntrega.SitCancela <> "S" And objEntrega.BAIXA <> "C" Then

                                            ' Foody Delivery rows are queued only while not
                                            ' dispatched, not cancelled and BAIXA is not "C".
                                            ' NotificarPlataformaDaExpedicao stays False, so the
                                            ' second phase updates them locally and never calls
                                            ' ExpedirEntrega for them.
                                            vNotificarItem.AlterarParaExpedidoNoTaltatix = True
                                            vNotificarItem.NotificarPlataformaDaExpedicao = False
                                            vNotificarItem.Indice = i
                                            vNotificarItem.Numero = DataGridView1.Rows(i).Cells(8).Value
                                            vNotificarItem.PlataformaDoPedido = DataGridView1.Rows(i).Cells(1).Value
                                            vNotificarItem.NomeEntregador = objEntrega.NomeEntregador
                                            vNotificarItem.AppLogistica = "Foody Delivery"
                                            vNotificarItem.UId = objEntrega.UIdFoodDelivery
                                            vNotificarExpedicaoAppLogistica.Add(vNotificarItem)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Covers rows already "Expedida". The cancel rule matches the first block.
                ' Finalisation needs BAIXA "P" and an IFood record that is not cancelled, not in
                ' "T" and not already Finalizada.
                If DataGridView1.Rows(i).Cells(2).Value = "Expedida" And mCint(DataGridView1.Rows(i).Cells(8).Value, 0) > 0 Then
                    Dim vIfood As New IFood
                    vIfood = vIfood.RetornaIFood("", DataGridView1.Rows(i).Cells(10).Value, "", "", "")

                    If vIfood IsNot Nothing Then
                        If mCint(vIfood.IdEntrega, 0) > 0 Then
                            Dim objEntrega As New Entrega

                            ' Unlike the first block, column 3 goes through mCint before the
                            ' delivery lookup.
                            objEntrega = objEntrega.RetornaEntrega(mCint(DataGridView1.Rows(i).Cells(3).Value, 0), 0, Nothing, "")

                            If objEntrega IsNot Nothing Then

                                If objEntrega.IDENTREGA > 0 Then
                                    If objEntrega.BAIXA = "C" And objEntrega.TIPO <> "T" And vIfood.Situacao <> "C" And vIfood.Cancelada <> "S" Then
                                        If CancelarEntrega(i, "Cancelado Pelo PDV", DataGridView1.Rows(i).Cells(1).Value, True, True, "") = False Then
                                            DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Cancelar Pelo PDV"
                                        End If
                                    End If

                                    If objEntrega.BAIXA = "P" And vIfood.Situacao <> "C" And vIfood.Situacao <> "T" And vIfood.Finalizada <> "S" Then
                                        If FinalizarEntrega(i, DataGridView1.Rows(i).Cells(1).Value) = False Then
                                            DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Finalizar Pelo PDV"
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

                ' Covers "Finalizada" rows. The only action is a late dispatch when the local side
                ' is dispatched with BAIXA "P" but the IFood record, in Situacao "F", is not yet
                ' Expedida. This is the only call that passes "T" as the last argument.
                If DataGridView1.Rows(i).Cells(2).Value = "Finalizada" And mCint(DataGridView1.Rows(i).Cells(8).Value, 0) > 0 Then
                    Dim vIfood As New IFood
                    vIfood = vIfood.RetornaIFood("", DataGridView1.Rows(i).Cells(10).Value, "", "", "")
                    If vIfood IsNot Nothing Then
                        If mCint(vIfood.IdEntrega, 0) > 0 Then
                            Dim objEntrega As New Entrega
                            objEntrega = objEntrega.RetornaEntrega(mCint(DataGridView1.Rows(i).Cells(3).Value, 0), 0, Nothing, "")

                            If objEntrega IsNot Nothing Then

                                If objEntrega.IDENTREGA > 0 Then
                                    If objEntrega.BAIXA = "P" And objEntrega.Expedido = "S" And vIfood.Expedida <> "S" AndAlso vIfood.Situacao = "F" Then
                                        If ExpedirEntrega(i, DataGridView1.Rows(i).Cells(1).Value, "ProcuraEntregasParaCancelarExpedirFinalizar",
                                                            0, mCint(DataGridView1.Rows(i).Cells(3).Value, 0), "T") = False Then
                                            DataGridView1.Rows(i).Cells(11).Value = "Falha na Tentativa de Expedir Pelo PDV"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next
            ' Second phase: confirms each queued item against Foody Delivery before anything is
            ' marked as dispatched.
            If vNotificarExpedicaoAppLogistica.Count > 0 Then
                Dim vNotificacaoExpedirEntregaAutomaticamente As New List(Of NotificarExpedicaoAppLogistica)
                Dim vUid As New List(Of String)
                For Each itemNotificarExAppLogistica In vNotificarExpedicaoAppLogistica
                    ' Only items tagged for Foody Delivery with a non-blank UId are queried, one
                    ' GET per item. RestSharp's Execute blocks until the response arrives.
                    If itemNotificarExAppLogistica.AppLogistica = "Foody Delivery" And itemNotificarExAppLogistica.UId.ToString.Trim.Length > 0 Then

                        Dim mClientFDPedido As New RestClient
                        Dim mRequestFDPedido As New RestRequest

                        mClientFDPedido = New RestClient("https://app.foodydelivery.com/rest/1.2/orders/" & itemNotificarExAppLogistica.UId.ToString.Trim)
                        mRequestFDPedido = New RestRequest(Method.GET)

                        ' The stored token is sent as-is in the Authorization header.
                        mRequestFDPedido.AddHeader("Authorization", VTokenFoodyDelivery)
                        mRequestFDPedido.AddHeader("Content-Type", "application/json;charset=UTF-8")
                        Dim mResponseFDPedido As IRestResponse = mClientFDPedido.Execute(mRequestFDPedido)

                        ' Only status codes 200 to 205 are accepted. Any other response drops the
                        ' item with no message in the grid.
                        If mResponseFDPedido.StatusCode >= 200 And mResponseFDPedido.StatusCode <= 205 Then
                            Dim mPedidoResposta As PedidoResposta = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PedidoResposta)(mResponseFDPedido.Content)

                            ' The status is trimmed and upper-cased before comparing, so
                            ' "dispatched" and " Ongoing " both match. A courier object is also
                            ' required, and its name replaces the name taken from the delivery
                            ' record.
                            If mPedidoResposta IsNot Nothing AndAlso (mCstr(mPedidoResposta.status).Trim.ToUpper = "DISPATCHED" Or mCstr(mPedidoResposta.status).Trim.ToUpper = "ONGOING") Then
                                If mPedidoResposta.courier IsNot Nothing Then
                                    itemNotificarExAppLogistica.NomeEntregador = mCstr(mPedidoResposta.courier.courierName)
                                    vNotificacaoExpedirEntregaAutomaticamente.Add(itemNotificarExAppLogistica)
                                End If
                            End If
                        End If

                    End If
                Next

                If vNotificacaoExpedirEntregaAutomaticamente.Count > 0 Then
                    For Each item In vNotificacaoExpedirEntregaAutomaticamente
                        If item.NotificarPlataformaDaExpedicao = True Then
                            ' Only Neemo and IFoodMerchant items notify their platform. The stored
                            ' Indice is used to read columns 1 and 3, so it must still point at
                            ' the row recorded in the first phase.
                            If ExpedirEntrega(item.Indice, DataGridView1.Rows(item.Indice).Cells(1).Value, "ProcuraEntregasParaCancelarExpedirFinalizar", 0, mCint(DataGridView1.Rows(item.Indice).Cells(3).Value, 0), "") = False Then
                                DataGridView1.Rows(item.Indice).Cells(11).Value = "Falha na Tentativa de Expedir Pela Foody Delivery Automatica"
                            End If
                        End If

                        If item.AlterarParaExpedidoNoTaltatix = True Then
                            Dim vIdEntregador As Long = 0

                            ' The courier list is loaded on demand, because the id lookups below
                            ' read from its items.
                            If ComboEntregador.Items.Count = 0 Then
                                CarregaEntregadores()
                            End If

                            ' Without a courier name, the id comes from the first five characters
                            ' of the combo's current text, or of its first item when no text is
                            ' selected. For example, "00012 - ABC" gives 12.
                            If item.NomeEntregador.Trim.Length = 0 Then

                                If ComboEntregador.Text.Trim.Length = 0 Then
                                    vIdEntregador = mCint(Mid(ComboEntregador.Items(0), 1, 5).Trim, 0)
                                Else
                                    vIdEntregador = mCint(Mid(ComboEntregador.Text, 1, 5).Trim, 0)
                                End If

                            Else

                                ' Matches the courier name against the item text from the ninth
                                ' character on, trimmed. In "00012 - ABC" that is "ABC", which
                                ' yields id 12. The loop starts at index 1 and does not stop
                                ' early, so the last match wins.
                                For mEntregador As Integer = 1 To ComboEntregador.Items.Count - 1
                                    If Mid(ComboEntregador.Items(mEntregador).ToString, 9).Trim = item.NomeEntregador.Trim Then
                                        vIdEntregador = mCint(Mid(ComboEntregador.Items(mEntregador), 1, 5).Trim, 0)
                                    End If
                                Next

                                ' No item matched the name, so the same fallback as the no-name
                                ' case applies.
                                If vIdEntregador = 0 Then
                                    If ComboEntregador.Text.Trim.Length = 0 Then
                                        vIdEntregador = mCint(Mid(ComboEntregador.Items(0), 1, 5).Trim, 0)
                                    Else
                                        vIdEntregador = mCint(Mid(ComboEntregador.Text, 1, 5).Trim, 0)
                                    End If

                                End If

                            End If

                            ' Marks the delivery dispatched locally using the order number from
                            ' column 8 and the resolved courier id. The result of ExpedirEntrega
                            ' is not checked.
                            Dim objEntrega As New Entrega
                            objEntrega.ExpedirEntrega(item.Numero, vIdEntregador)
                        End If
                    Next
                End If
            End If

        End If

    End Function

End Class
