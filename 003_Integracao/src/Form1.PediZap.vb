' Pulls orders from the PediZap REST API into the local delivery system, or imports one order
' given as JSON text. With no JSON, it polls up to two configured accounts (the
' VURLPediZap/VTokenPediZap pair and the VURLPediZap1/VTokenPediZap1 pair), asking each for orders
' in status 2 and then status 3. Status-2 orders that are new here are fetched one by one, saved
' to disk, mapped into an Entrega with its MovEntra items, then approved by the operator or
' automatically. Approved orders are inserted and confirmed back with status 4, and refused ones
' are sent status 3. Status-3 orders cancel any matching local delivery and are answered with
' status 6. Every outcome is added as a row to DataGridView1, while requests and failures go to
' DataGridRequisicao and the operational log.
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Net
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports Microsoft.SqlServer.Server
Imports Integracao.PediZap

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has two modes chosen by ArqJson: non-blank text is imported directly as one order, and blank
    ''' text starts the polling of the configured accounts. Nothing is ever assigned to the return
    ''' value, so callers always get Nothing and must read the results from the grids and the
    ''' operational log. Any exception thrown anywhere in either mode is caught at the end, logged
    ''' and shown, and is not rethrown.
    ''' </summary>
    Function ProcuraPedidosPendentesPediZap(Optional ArqJson As String = "") As Object
        Try

            ' Funcoes is only used here for RetornaEntregaPediZap, which fills the Entrega and the
            ' MovEntra list it is handed.
            Dim Fn As New Funcoes
            Dim rt As RetornaPedido
            If ArqJson.Trim.Length > 0 Then
                ' Only the first line of the text is kept, cut at the first CR+LF. For example,
                ' "{a}" & vbCrLf & "{b}" becomes "{a}". A CR+LF at position 0 gives IndexOf = 0,
                ' so nothing is cut in that case.
                If ArqJson.IndexOf(vbCrLf) > 0 Then
                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))
                End If

                ' Every backslash is replaced with a space before deserializing, so JSON escape
                ' sequences in the text do not reach the parser as escapes.
                rt = JsonConvert.DeserializeObject(Of RetornaPedido)(ArqJson.Replace("\", " "))
                If rt IsNot Nothing Then
                    Dim Ent As New Entrega
                    Dim TmovEntra As New List(Of MovEntra)
                    ' Only the first order in the list, pedido(0), is imported, even if the text
                    ' holds several.
                    Fn.RetornaEntregaPediZap(rt.Pedidos.pedido(0), Ent, TmovEntra)
                    Dim Retor As Long = 0
                    Dim Entreg As Long = 0
                    ' Same call as the polling path except that the fourth argument is True here
                    ' and False there. Retor is read after the call, and a value above zero is
                    ' treated as a successful insert.
                    Entreg = Ent.InsereEntrega(Ent, Retor, TmovEntra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, True, False, False, False, False, True, False, False, False, False, False, False, False, False)
                    If Retor > 0 Then
                        Ent.IDENTREGA = Entreg
                        ' Copies the new delivery id onto every item so that the in-memory objects
                        ' match what was just inserted.
                        For Each Mov As MovEntra In TmovEntra
                            Mov.id_entrega = Entreg
                        Next
                        ' The row marks the order as integrated and stores the returned values,
                        ' the timestamp, the platform id and a "manual" note. The 14th column is
                        ' ticked when RETIRARBALCAO is "S", and the last column is "E".
                        DataGridView1.Rows.Add(False, "PediZap", "Integrada", Entreg, "OK", " ", " ", "OK", Retor, Now.ToShortDateString & " " & Now.ToShortTimeString, rt.Pedidos.pedido(0).id, " ", "Integração Manual - " & rt.Pedidos.pedido(0).id, IIf(Ent.RETIRARBALCAO = "S", True, False), "E")
                        ' The new row is made current so that ExibeEntrega can show it through
                        ' CurrentRow.Index.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                    Else
                        ' A failed insert still gets a row, with a pickup flag of False and a
                        ' blank type, and it is painted red below.
                        DataGridView1.Rows.Add(False, "PediZap", "Não Integrada", Entreg, "Falha", " ", " ", "Falha", Retor, Now.ToShortDateString & " " & Now.ToShortTimeString, rt.Pedidos.pedido(0).id, " ", rt.Pedidos.pedido(0).id, False, " ")
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If

                End If
            Else
                ' In VB, And binds tighter than Or, so this reads as (first pair complete) Or
                ' (second pair complete). An account needs both its token and its URL to be used.
                If (VTokenPediZap.Length > 0 And VURLPediZap.Length > 0) Or VTokenPediZap1.Length > 0 And VURLPediZap1.Length > 0 Then
                    Dim Pedi1 As Boolean = VTokenPediZap.Length > 0 And VURLPediZap.Length > 0
                    Dim Pedi2 As Boolean = VTokenPediZap1.Length > 0 And VURLPediZap1.Length > 0
                    If Pedi1 Or Pedi2 Then
                        ' The range of J covers only the configured accounts. With only the first
                        ' account, J runs 1 To 1. With only the second, it runs 2 To 2. With both,
                        ' it runs 1 To 2.
                        For J As Integer = IIf(Pedi1, 1, 2) To IIf(Pedi2, 2, 1)
                            ' The first pass (I = 1) asks for status=2, and the second pass (I =
                            ' 2) asks for status=3.
                            For I = 1 To 2
                                ' TLS 1.2 is forced process-wide before each request is built.
                                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                Dim Cliente As RestClient
                                Dim request As New RestRequest(Method.GET)
                                ' Each branch checks both J and its flag, so every request uses
                                ' the URL and token of the same account.
                                If J = 1 And Pedi1 Then
                                    If I = 1 Then
                                        Cliente = New RestClient(VURLPediZap & "/api/pedido?status=2")
                                    Else
                                        Cliente = New RestClient(VURLPediZap & "/api/pedido?status=3")
                                    End If
                                    request.AddHeader("Authorization", VTokenPediZap)

                                    request.AddHeader("Accept", "text/json")
                                ElseIf J = 2 And Pedi2 Then
                                    If I = 1 Then
                                        Cliente = New RestClient(VURLPediZap1 & "/api/pedido?status=2")
                                    Else
                                        Cliente = New RestClient(VURLPediZap1 & "/api/pedido?status=3")
                                    End If
                                    request.AddHeader("Authorization", VTokenPediZap1)
                                    request.AddHeader("Accept", "text/json")
                                End If
                                Dim Resp As IRestResponse = Cliente.Execute(request)
                                ' Any status from 200 to 205 counts as success. Anything else ends
                                ' the whole method through the else branch below.
                                If Resp.StatusCode >= 200 And CInt(Resp.StatusCode) <= 205 Then
                                    ' The log entry records the raw response body and the status
                                    ' code for this query.
                                    InsereLogOperacional(Operador, "Integração", "PediZap", "Pedido-" & IIf(J = 1 And Pedi1, VURLPediZap, VURLPediZap1) & "/api/pedido?data=" & Now.ToShortDateString & "&status=" & IIf(I = 1, "2", "3"), 2, "Eventos", "", Resp.Content, "Status", "", Resp.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("PediZap - " & IIf(J = 1 And Pedi1, VURLPediZap, VURLPediZap1) & "/api/pedido?status=" & IIf(I = 1, "2", "3"), Now.ToShortDateString & " " & Now.ToLongTimeString, Resp.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                    ' The response is parsed without the backslash replacement
                                    ' used in the manual mode.
                                    Dim Dados As RetornaPedido = JsonConvert.DeserializeObject(Of RetornaPedido)(Resp.Content)
                                    If Dados IsNot Nothing Then
                                        If Dados.Pedidos IsNot Nothing Then
                                            If Dados.Pedidos.pedido IsNot Nothing Then
                                                ' Each order is handled by its own status field, not
                                                ' by the status of the query. An order whose status
                                                ' is neither "2" nor "3" is ignored.
                                                For Each Ped As pedido In Dados.Pedidos.pedido
                                                    Dim situ As String = ""
                                                    situ = Ped.status
                                                    Select Case situ
                                                        Case "2"
                                                            ' An order already recorded here is confirmed again and not inserted
                                                            ' a second time.
                                                            If PedidoExistente(Ped.id, "Z") = True Then
                                                                ' For an order already present here, the only call
                                                                ' is a PUT with status 4, and its response is not
                                                                ' checked.
                                                                Dim Cliente3 As New RestClient
                                                                Dim request3 As New RestRequest(Method.PUT)
                                                                If J = 1 And Pedi1 Then
                                                                    Cliente3 = New RestClient(VURLPediZap & "/api/pedido/" & Ped.id.Trim)
                                                                    request3.AddHeader("Authorization", VTokenPediZap)
                                                                ElseIf J = 2 And Pedi2 Then
                                                                    Cliente3 = New RestClient(VURLPediZap1 & "/api/pedido/" & Ped.id.Trim)
                                                                    request3.AddHeader("Authorization", VTokenPediZap1)
                                                                End If
                                                                request3.AddHeader("Accept", "text/json")
                                                                request3.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                                request3.AddParameter("status", "4")
                                                                Cliente3.Execute(request3)
                                                            Else
                                                            ' A new order is fetched again by its id, and the
                                                            ' full record returned by this call is what gets
                                                            ' imported.
                                                            Dim Client1 As New RestClient
                                                            Dim request1 As New RestRequest(Method.GET)
                                                            If J = 1 And Pedi1 Then
                                                                Client1 = New RestClient(VURLPediZap & "/api/pedido/" & Ped.id.Trim)
                                                                request1.AddHeader("Authorization", VTokenPediZap)
                                                            ElseIf J = 2 And Pedi2 Then
                                                                Client1 = New RestClient(VURLPediZap1 & "/api/pedido/" & Ped.id.Trim)
                                                                request1.AddHeader("Authorization", VTokenPediZap1)
                                                            End If

                                                            request1.AddHeader("Accept", "text/json")
                                                            Dim Resp1 As IRestResponse = Client1.Execute(request1)
                                                            If Resp1.StatusCode >= 200 And CInt(Resp1.StatusCode) <= 205 Then
                                                                Dim Dados1 As RetornaPedido = JsonConvert.DeserializeObject(Of RetornaPedido)(Resp1.Content)
                                                                If Dados1 IsNot Nothing Then
                                                                    'Criar arquivo do pedido no diretório PediZap
                                                                    If Directory.Exists(Application.StartupPath & "\PediZap") = False Then
                                                                        Directory.CreateDirectory(Application.StartupPath & "\PediZap")
                                                                    End If
                                                                    If Directory.Exists(Application.StartupPath & "\PediZap") Then
                                                                        ' Trailing separators are removed from the folder
                                                                        ' path so that the prefix test below compares
                                                                        ' against exactly one separator.
                                                                        Dim PastaPediZap As String = Path.GetFullPath(Application.StartupPath & "\PediZap").TrimEnd(Path.DirectorySeparatorChar)
                                                                        Dim ArqPedido As String = Path.GetFullPath(PastaPediZap & "\" & Ped.id.Trim & ".Json")
                                                                        ' The file is written only if the resolved path
                                                                        ' still lies inside the PediZap folder. For example,
                                                                        ' an id of "..\x" resolves to StartupPath\x.Json,
                                                                        ' fails this test and is not written, but the import
                                                                        ' still goes ahead.
                                                                        If ArqPedido.StartsWith(PastaPediZap & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                                                                            Using write As New StreamWriter(ArqPedido, True)
                                                                                write.WriteLine(Resp1.Content)
                                                                                write.Close()
                                                                            End Using
                                                                        End If
                                                                    End If

                                                                    Dim Ent As New Entrega
                                                                    Dim TmovEntra As New List(Of MovEntra)

                                                                    ' As in the manual mode, only pedido(0) of the
                                                                    ' fetched response is mapped.
                                                                    Fn.RetornaEntregaPediZap(Dados1.Pedidos.pedido(0), Ent, TmovEntra)
                                                                    ' Builds a client record from the delivery's fields,
                                                                    ' and it is used here only by the approval form. The
                                                                    ' same Endereco value fills both ENDER and ENDERENT.
                                                                    Dim NewCli As New Clientes
                                                                    NewCli.CODIGO = Ent.CLIENTE
                                                                    NewCli.BAIRRO = Ent.BAIRRO
                                                                    NewCli.CELULAR = Ent.CELULAR
                                                                    NewCli.CEP = Ent.CEP
                                                                    NewCli.CIDADE = Ent.Cidade
                                                                    NewCli.CPF = Ent.cpf
                                                                    NewCli.EMAIL = Ent.EMAIL
                                                                    NewCli.ENDER = Ent.Endereco
                                                                    NewCli.ENDERENT = Ent.Endereco
                                                                    NewCli.ESTADO = Ent.UF
                                                                    NewCli.FONE = Ent.FONE
                                                                    NewCli.NOME = Ent.NOMCLIENTE
                                                                    NewCli.NUMERO = Ent.NUMERO
                                                                    NewCli.OBSCLI = Ent.OBSCLI
                                                                    Dim Resultado As Integer = 0
                                                                    ' With automatic approval turned on, no form is
                                                                    ' shown and the order is treated as approved.
                                                                    If AprovacaoAutomaticaIntegracao = True Then
                                                                        Resultado = DialogResult.OK
                                                                    Else
                                                                        Dim Frm As New FrmExibePedido
                                                                        Frm.Text = "Pedido PediZap"
                                                                        Frm.XEntrega = Ent
                                                                        Frm.TMoventra = TmovEntra
                                                                        Frm.XCliente = NewCli
                                                                        Frm.NomePlataforma = "PediZap"
                                                                        ' For these two store codes, the form opens
                                                                        ' minimized and without an owner window. Every other
                                                                        ' store gets a modal dialog owned by this form.
                                                                        If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                            Frm.WindowState = FormWindowState.Minimized
                                                                            Resultado = Frm.ShowDialog()
                                                                        Else
                                                                            Resultado = Frm.ShowDialog(Me)
                                                                        End If
                                                                        Frm.Dispose()

                                                                    End If
                                                                    ' Stops any sound playing through My.Computer.Audio
                                                                    ' once a decision has been made, whichever way it
                                                                    ' went.
                                                                    My.Computer.Audio.Stop()
                                                                    If Resultado = DialogResult.OK Then 'Pedido Aprovado
                                                                        ' ArqJson is reused to hold the fetched order
                                                                        ' re-serialized by Json.NET, not the raw response
                                                                        ' text. This string goes into the grid row and the
                                                                        ' IFood record.
                                                                        ArqJson = JsonConvert.SerializeObject(Dados1)
                                                                        Dim Retor As Long = 0
                                                                        Dim Entreg As Long = 0
                                                                        ' The fourth argument is False here, while the
                                                                        ' manual mode passes True. All the other flags are
                                                                        ' the same.
                                                                        Entreg = Ent.InsereEntrega(Ent, Retor, TmovEntra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, True, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                                        'Insere Delivery
                                                                        If Retor > 0 Then
                                                                            Ent.IDENTREGA = Entreg
                                                                            For Each Mov As MovEntra In TmovEntra
                                                                                Mov.id_entrega = Entreg
                                                                            Next
                                                                            ' The row has the same layout as in the manual mode,
                                                                            ' plus one more column that holds the order JSON.
                                                                            DataGridView1.Rows.Add(False, "PediZap", "Integrada", Entreg, "OK", " ", " ", "OK", Retor, Now.ToShortDateString & " " & Now.ToShortTimeString, Ped.id, " ", Ped.id, IIf(Ent.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                                            ' Records the integrated order with AppDelivery "Z",
                                                                            ' Situacao "T" and TipoLcto "E". The same "Z" code
                                                                            ' is passed to PedidoExistente, PedidoJaCancelado
                                                                            ' and RetornaIFood further down.
                                                                            Dim IFd As New IFood
                                                                            IFd.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                            IFd.Motivo = ""
                                                                            IFd.NumEntrega = Retor
                                                                            IFd.PastaLeitura = ""
                                                                            IFd.Situacao = "T"
                                                                            IFd.IdEntrega = mCint(Entreg, 0)
                                                                            IFd.AppDelivery = "Z"
                                                                            IFd.IdDelivery = Ped.id
                                                                            IFd.Code = Ped.id
                                                                            IFd.TipoLcto = "E"
                                                                            IFd.JSon = ArqJson
                                                                            IFd.InsereIFood(IFd)
                                                                            'Confirmar no PediZap
                                                                            Dim Cliente2 As New RestClient
                                                                            Dim request2 As New RestRequest(Method.PUT)
                                                                            If J = 1 And Pedi1 Then
                                                                                Cliente2 = New RestClient(VURLPediZap & "/api/pedido/" & Ped.id.Trim)
                                                                                request2.AddHeader("Authorization", VTokenPediZap)
                                                                            ElseIf J = 2 And Pedi2 Then
                                                                                Cliente2 = New RestClient(VURLPediZap1 & "/api/pedido/" & Ped.id.Trim)
                                                                                request2.AddHeader("Authorization", VTokenPediZap1)
                                                                            End If

                                                                            request2.AddHeader("Accept", "text/json")
                                                                            request2.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                                            request2.AddParameter("status", "4")
                                                                            ' The response status is read, but nothing depends
                                                                            ' on it.
                                                                            Dim Resp2 As IRestResponse = Cliente2.Execute(request2)
                                                                            If Resp2.StatusCode = HttpStatusCode.OK Then
                                                                            End If
                                                                        Else
                                                                            ' A failed insert is shown in red, and the platform
                                                                            ' is sent nothing in this case.
                                                                            DataGridView1.Rows.Add(False, "PediZap", "Não Integrada", Entreg, "Falha", " ", " ", "Falha", Retor, Now.ToShortDateString & " " & Now.ToShortTimeString, Ped.id, " ", Ped.id, False, " ")
                                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                        End If
                                                                    Else
                                                                        'Retorna status como pedido não aceito
                                                                        Dim Cliente2 As New RestClient
                                                                        ' An operator refusal is sent as status 3 to the
                                                                        ' order's own account.
                                                                        Dim request2 As New RestRequest(Method.PUT)
                                                                        If J = 1 And Pedi1 Then
                                                                            Cliente2 = New RestClient(VURLPediZap & "/api/pedido/" & Ped.id.Trim)
                                                                            request2.AddHeader("Authorization", VTokenPediZap)
                                                                        ElseIf J = 2 And Pedi2 Then
                                                                            Cliente2 = New RestClient(VURLPediZap1 & "/api/pedido/" & Ped.id.Trim)
                                                                            request2.AddHeader("Authorization", VTokenPediZap1)
                                                                        End If
                                                                        request2.AddHeader("Accept", "text/json")
                                                                        request2.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                                        request2.AddParameter("status", "3")
                                                                        Dim Resp2 As IRestResponse = Cliente2.Execute(request2)
                                                                        ' The "Rejeitada" row and the IFood record with
                                                                        ' Situacao "R", NumEntrega "0" and IdEntrega 0 are
                                                                        ' written only if the platform answers 200.
                                                                        ' Otherwise nothing about the refusal is recorded
                                                                        ' locally.
                                                                        If Resp2.StatusCode = HttpStatusCode.OK Then
                                                                            DataGridView1.Rows.Add(False, "PediZap", "Rejeitada", 0, "Rejeitada Pelo Operador", " ", " ", " ", 0, Now.ToShortDateString & " " & Now.ToShortTimeString, Ped.id, " ", Ped.id, False, " ")
                                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                            Dim IFd As New IFood
                                                                            IFd.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                            IFd.Motivo = ""
                                                                            IFd.NumEntrega = "0"
                                                                            IFd.PastaLeitura = ""
                                                                            IFd.Situacao = "R"
                                                                            IFd.IdEntrega = 0
                                                                            IFd.AppDelivery = "Z"
                                                                            IFd.IdDelivery = Ped.id
                                                                            IFd.Code = Ped.id
                                                                            IFd.InsereIFood(IFd)
                                                                        End If

                                                                    End If
                                                                End If
                                                            End If
                                                            End If
                                                        ' Local cancellation runs only when the order exists
                                                        ' here and is not yet marked cancelled. The status-6
                                                        ' answer further down is sent in every case.
                                                        Case "3"   '3 Significa pedido cancelado pela plataforma
                                                            'Se já existir o pedido aqui sistema, então vamos excluir a entrega (se não foi feito antes, será cancelado na rotina)
                                                            If PedidoExistente(Ped.id, "Z") = True Then
                                                                If PedidoJaCancelado(Ped.id, "Z") = False Then
                                                                    Dim IFd As New IFood
                                                                    ' Finds the stored IFood record by delivery id and
                                                                    ' app code "Z", with the other filters left empty.
                                                                    IFd = IFd.RetornaIFood("", Ped.id, "Z", "", "")
                                                                    If IFd IsNot Nothing Then
                                                                        ' Goes on only when a linked delivery id above zero
                                                                        ' is stored and the record is not already in
                                                                        ' Situacao "C".
                                                                        If mCint(IFd.IdEntrega, 0) > 0 And IFd.Situacao <> "C" Then
                                                                            Dim xEnt As New Entrega
                                                                            xEnt = xEnt.RetornaEntrega(IFd.IdEntrega, 0, Nothing, "")
                                                                            If xEnt IsNot Nothing Then
                                                                                ' Cancellation is keyed on the delivery's NUMERO, so
                                                                                ' a delivery whose number is zero or cannot be
                                                                                ' converted is skipped.
                                                                                If mCint(xEnt.NUMERO, 0) > 0 Then
                                                                                    Dim Retorno As Long = 0
                                                                                    ' Only when CancelaEntrega returns True is the IFood
                                                                                    ' record marked "C" with a platform-cancel reason
                                                                                    ' and a red "Cancelada" row added. If it returns
                                                                                    ' False, nothing is recorded.
                                                                                    If xEnt.CancelaEntrega("", "", xEnt.NUMERO, Retorno, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False) = True Then
                                                                                        IFd.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                        IFd.Motivo = "Cancelado Pela Plataforma"
                                                                                        IFd.Situacao = "C"
                                                                                        IFd.AppDelivery = "Z"
                                                                                        IFd.CancelarIFood(IFd)
                                                                                        DataGridView1.Rows.Add(False, "PediZap", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", xEnt.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, Ped.id, " ", Ped.id, False, " ")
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

                                                            ' Every status-3 order gets a PUT with status 6,
                                                            ' even when nothing was cancelled locally. Unlike
                                                            ' the status-4 and status-3 PUTs, this one adds no
                                                            ' Content-Type header.
                                                            Dim Client2 As New RestClient
                                                            Dim request2 As New RestRequest(Method.PUT)
                                                            If J = 1 And Pedi1 Then
                                                                Client2 = New RestClient(VURLPediZap & "/api/pedido/" & Ped.id.Trim)
                                                                request2.AddHeader("Authorization", VTokenPediZap)
                                                            ElseIf J = 2 And Pedi2 Then
                                                                Client2 = New RestClient(VURLPediZap1 & "/api/pedido/" & Ped.id.Trim)
                                                                request2.AddHeader("Authorization", VTokenPediZap1)
                                                            End If

                                                            request2.AddHeader("Accept", "text/json")
                                                            request2.AddParameter("status", "6")
                                                            Dim Resp2 As IRestResponse = Client2.Execute(request2)
                                                            ' The response status is read, but nothing depends
                                                            ' on it.
                                                            If Resp2.StatusCode = HttpStatusCode.OK Then
                                                            End If
                                                    End Select
                                                Next
                                            End If
                                        End If
                                    End If

                                Else
                                    ' A failed query is logged with its body and status code and
                                    ' shown in DataGridRequisicao. Exit Function then ends the
                                    ' whole run, so any remaining status query and the second
                                    ' account are skipped until the next call.
                                    InsereLogOperacional(Operador, "Integração", "PediZap", "Falha - Comunicação Não Estabelecida Com a PediZap" & IIf(J = 1 And Pedi1, VURLPediZap, VURLPediZap1) & "/api/pedido?data=" & Now.ToShortDateString & "&status=" & IIf(I = 1, "2", "3"), 2, "Eventos", "", Resp.Content, "Status", "", Resp.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("PediZap - " & "Falha - Comunicação Não Estabelecida Com a PediZap" & IIf(J = 1 And Pedi1, VURLPediZap, VURLPediZap1) & "/api/pedido?data=" & Now.ToShortDateString & "&status=" & IIf(I = 1, "2", "3"), Now.ToShortDateString & " " & Now.ToLongTimeString, Resp.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                    Exit Function
                                End If
                            Next
                        Next

                    End If
                Else
                    ' Reached when neither account has both a token and a URL. The gap is logged
                    ' and shown, and then Button1_Click is invoked directly with Button1 as the
                    ' sender.
                    InsereLogOperacional(Operador, "Integração", "PediZap", "Falha", 2, "Configuração", "", "", "Status", "", "Falha - Informações Insuficientes na Configuração PediZap", "", "", "", "", "", "", "", "", "", "")
                    DataGridRequisicao.Rows.Add("PediZap - " & "Falha - Informações Insuficientes na Configuração PediZap", Now.ToShortDateString & " " & Now.ToLongTimeString, "")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()
                    Button1_Click(Button1, New EventArgs)
                End If
            End If
        Catch ex As Exception
            ' Catches any exception from either mode, including errors from deserializing or from
            ' a missing pedido(0). Its message is logged under "Configuração" and shown in
            ' DataGridRequisicao. Any row already added to a grid before the error stays there.
            InsereLogOperacional(Operador, "Integração", "PediZap", "Falha", 2, "Configuração", "", "", "Status", "", "Falha - " & ex.Message, "", "", "", "", "", "", "", "", "", "")
            DataGridRequisicao.Rows.Add("PediZap - " & "Falha - " & ex.Message, Now.ToShortDateString & " " & Now.ToLongTimeString, "")
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Me.Refresh()
        End Try
    End Function

End Class
