' Turns order replies from a remote delivery API into deliveries in the local system.
' ProcuraPedidosPendentesELREBEX either imports a reply passed in by the caller or, with no
' argument, checks access and polls the API over HTTPS with RestSharp. Both paths hand the text to
' DesserializarELREBEX, which strips JSON escaping, quotes and accents, splits the text at each
' "<PEDIDO>" tag and deserializes each piece with XmlSerializer after RetiraSinalMenorMaiorErrado
' blanks stray angle brackets. Each new order becomes an Entrega with its MovEntra items, which is
' approved, inserted, confirmed back to the API and logged in the grids and an IFood record.
' DesserializarZENVAFEN applies the same clean-up and split to lower-case "pedido" documents.
Imports System.IO
Imports System.Net
Imports System.Xml.Serialization
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns one PEDIDO per non-blank "&lt;PEDIDO&gt;" piece, and an empty list when no piece
    ''' remains. If any piece fails to parse, the whole call fails: the error is rethrown as a plain
    ''' Exception that carries only the message, so the original exception type and stack are not
    ''' passed on.
    ''' </summary>
    Public Function DesserializarELREBEX(ArqJSon As String) As List(Of ELREBEX.PEDIDO)
        Dim Pedidos As New List(Of ELREBEX.PEDIDO)
        Try
            ' The chain unwraps XML that arrives as a JSON string. "<\/" and "\/" become "/". The
            ' `"xml":"` key, every double quote and the array punctuation "[{", "}]" and "},{" are
            ' dropped, so several JSON objects collapse into one run of XML. Accented vowels
            ' become plain letters, and "&" becomes a space so XmlSerializer never meets a bare
            ' entity start.
            ArqJSon = ArqJSon.Replace("<\/", "</").Replace(vbCrLf, "").Replace("\/", "/").Replace("[ENTER]", "").Replace("""xml"":""", "").Replace("""", "").Replace("[{", "").Replace("}]", "").Replace("Á", "A").Replace("À", "A").Replace("É", "E").Replace("Í", "I").Replace("Ó", "O").Replace("Ú", "U").Replace("á", "a").Replace("à", "a").Replace("é", "e").Replace("í", "i").Replace("ó", "o").Replace("ú", "u").Replace("},{", "").Replace("&", " ").Replace(vbCrLf, "")

            ' Removes runs of 1 to 1000 spaces between ">" and "<". For example, "> <" with three
            ' spaces between the brackets is matched when x = 3. Longer runs, or a lone line feed
            ' between tags, are left in place.
            For x As Integer = 1 To 1000
                ArqJSon = ArqJSon.Replace(">" & Space(x) & "<", "><")
            Next x

            ' Split consumes the "<PEDIDO>" tag itself, and the text before the first tag becomes
            ' element 0. That element is normally blank after the clean-up, so the Trim test skips
            ' it.
            Dim Texto() As String = Split(ArqJSon, "<PEDIDO>")
            Dim Registro As String

            For Each Registro In Texto
                If Registro.Trim.Length > 0 Then

                    ' Puts back the opening tag that Split removed, so each piece is a complete
                    ' PEDIDO element again.
                    Registro = "<PEDIDO>" & mCstr(Registro)
                    ' Runs after the tag is restored, so the first "<" the scan sees belongs to
                    ' "<PEDIDO>". Any text after "</PEDIDO>", such as a closing wrapper, is also
                    ' cut off here.
                    Registro = RetiraSinalMenorMaiorErrado(Registro)

                    Dim p As New ELREBEX.PEDIDO
                    ' A new serializer is built for every piece. The PEDIDO type's mapping decides
                    ' which element names are accepted, so a piece with an unknown root throws and
                    ' aborts the whole list.
                    Dim x As New XmlSerializer(GetType(ELREBEX.PEDIDO))
                    Dim r As TextReader = New StringReader(Registro.ToString)
                    p = x.Deserialize(r)

                    Pedidos.Add(p)
                End If
            Next

            Return Pedidos

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Scans once from left to right and remembers whether the last bracket it kept opened a tag
    ''' (PrimeiroMenor) or closed one (PrimeiroMaior). Every replacement swaps one character for a
    ''' space, so the string length and the loop index stay aligned.
    ''' </summary>
    Public Function RetiraSinalMenorMaiorErrado(XStr As String) As String

        Dim PrimeiroMenor As Integer = 0
        Dim PrimeiroMaior As Integer = 0
        Dim Posicao As Integer = 0

        For x As Integer = 1 To Len(XStr)
            ' If a "<" arrives while an earlier "<" is still open, the earlier one becomes a
            ' space. For example, in "<T>a<b</T>", the "<" before b is blanked when the "<" of
            ' "</T>" is reached, giving "<T>a b</T>".
            If Mid(XStr, x, 1) = "<" And PrimeiroMenor > 0 Then
                XStr = Mid(XStr, 1, PrimeiroMenor - 1) & " " & Mid(XStr, PrimeiroMenor + 1)
            End If

            ' Opens a tag only when none is open. The position recorded here is the one that a
            ' later "<" would blank.
            If Mid(XStr, x, 1) = "<" And PrimeiroMenor = 0 Then
                PrimeiroMenor = x
                PrimeiroMaior = 0
            End If

            ' If a ">" follows another ">" with no "<" between them, the second one becomes a
            ' space. For example, "<A>x>y<B>" becomes "<A>x y<B>". After the swap, the check below
            ' sees a space and leaves the state unchanged.
            If Mid(XStr, x, 1) = ">" And PrimeiroMaior > 0 Then
                XStr = Mid(XStr, 1, x - 1) & " " & Mid(XStr, x + 1)
            End If


            ' Closes the open tag, which clears PrimeiroMenor so that the next "<" starts a new
            ' tag.
            If Mid(XStr, x, 1) = ">" And PrimeiroMaior = 0 Then
                PrimeiroMaior = x
                PrimeiroMenor = 0
            End If

        Next

        ' Searches an upper-cased copy so that the closing tag matches in any case. Posicao is
        ' zero-based, so Mid(1, Posicao + 9) keeps everything through the 9-character "</PEDIDO>".
        ' For example, in "<PEDIDO>x</PEDIDO>tail", IndexOf gives 9 and the first 18 characters
        ' are kept.
        Posicao = XStr.ToUpper.IndexOf("</PEDIDO>")

        ' If the closing tag is missing or sits at index 0, the string is returned whole.
        If Posicao > 0 Then
            XStr = Mid(XStr, 1, Posicao + 9)
        End If

        Return XStr
    End Function

    ''' <summary>
    ''' Returns a pedidos object whose pedido list stays Nothing, not empty, when no order was read,
    ''' so callers must test for Nothing. Errors are rethrown with only the message, the same way
    ''' DesserializarELREBEX does.
    ''' </summary>
    Public Function DesserializarZENVAFEN(ArqJSon As String) As ZENVAFENPedido.pedidos
        Dim Pedidos As New ZENVAFENPedido.pedidos
        Try
            ' Same clean-up as DesserializarELREBEX, except that "&" is left in place.
            ArqJSon = ArqJSon.Replace("<\/", "</").Replace(vbCrLf, "").Replace("\/", "/").Replace("[ENTER]", "").Replace("""xml"":""", "").Replace("""", "").Replace("[{", "").Replace("}]", "").Replace("Á", "A").Replace("À", "A").Replace("É", "E").Replace("Í", "I").Replace("Ó", "O").Replace("Ú", "U").Replace("á", "a").Replace("à", "a").Replace("é", "e").Replace("í", "i").Replace("ó", "o").Replace("ú", "u").Replace("},{", "")

            ' Unlike the ELREBEX path, this loop removes only a line feed followed by 1 to 1000
            ' spaces between tags. A line feed with no spaces, or spaces with no line feed, stay
            ' in the text.
            For x As Integer = 1 To 1000
                ArqJSon = ArqJSon.Replace(">" & vbLf & Space(x) & "<", "><")
            Next x

            ' Matches the declaration as it reads after all double quotes were removed, and only
            ' when a line feed follows it.
            ArqJSon = ArqJSon.Replace("<?xml version=1.0 encoding=UTF8?>" & vbLf, "")

            ' Removes the root "pedidos" wrapper, including the empty "<pedidos/>" form with or without
            ' a line feed, so an empty reply leaves no text and the loop below is skipped.
            ArqJSon = ArqJSon.Replace(vbLf & "</pedidos>" & vbLf, "").Replace("</pedidos>" & vbLf, "").Replace("</pedidos>", "").Replace("<pedidos>", "").Replace("<pedidos/>" & vbLf, "").Replace(vbLf & "<pedidos/>" & vbLf, "").Replace("<pedidos/>", "")

            If ArqJSon.Trim.Length > 0 Then
                ' The "<pedido>" tag is consumed by Split, and the text before it forms a blank
                ' first element that the Trim test below skips.
                Dim Texto() As String = Split(ArqJSon, "<pedido>")
                Dim Registro As String

                For Each Registro In Texto

                    If Registro.Trim.Length > 0 Then

                        ' Restores the opening tag and rewrites a "</Pedido>" closing tag to lower
                        ' case. XML names are case-sensitive, so the closing tag must match the
                        ' restored "<pedido>" or deserialization fails. No stray-bracket pass runs
                        ' on this path.
                        Registro = "<pedido>" & Registro.Replace("</Pedido>", "</pedido>")


                        Dim p As New ZENVAFENPedido.pedido

                        Dim x As New XmlSerializer(GetType(ZENVAFENPedido.pedido))

                        Dim r As TextReader = New StringReader(Registro.ToString)
                        p = x.Deserialize(r)


                        ' The list is created lazily when the first non-null order arrives, which
                        ' is why an empty reply leaves it as Nothing.
                        If Not p Is Nothing Then
                            If Pedidos.pedido Is Nothing Then
                                Pedidos.pedido = New List(Of ZENVAFENPedido.pedido)
                            End If
                            Pedidos.pedido.Add(p)
                        End If

                    End If
                Next
            End If

            Return Pedidos

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' With ArqJson supplied, it imports those orders directly. With the default empty string, it
    ''' runs the access check and polling path. The function is declared without a type and returns
    ''' Nothing. Any exception is caught and written in red to DataGridRequisicao instead of
    ''' reaching the caller.
    ''' </summary>
    Public Function ProcuraPedidosPendentesELREBEX(Optional ArqJson As String = "")
        Try
            Dim funcao As New ELREBEX.Funcoes

            ' Static locals keep their values between calls on this form. The first flag records
            ' that an access check once returned 200. The second starts True and is cleared on the
            ' first call after that.
            Static fJaTransmitidoSolicitacaoDeAcesso As Boolean = False
            Static fFoiOkRequisicaoELREBEX As Boolean = True

            Dim StatusCode As Integer = 0
            Dim StatusDatasSolicitacao As String = ""


            If ArqJson.Length > 0 Then
                Dim Pedidos As New List(Of ELREBEX.PEDIDO)
                ' VeioPeloAutomatico starts True and is cleared by the first order, so the first
                ' order in the text is inserted even if PedidoJaProcessado reports it as already
                ' seen. Every later order must be new. VB's Or evaluates both sides, so
                ' PedidoJaProcessado is still called for the first order.
                Dim VeioPeloAutomatico As Boolean = True
                Pedidos = DesserializarELREBEX(ArqJson)

                If Not Pedidos Is Nothing Then
                    If Pedidos.Count > 0 Then
                        For Each xPEDIDO In Pedidos


                            If Not PedidoJaProcessado(xPEDIDO.NUMEROPEDIDO, "Q", xPEDIDO.NUMEROPEDIDO, Nothing) Or VeioPeloAutomatico = True Then
                                VeioPeloAutomatico = False

                                Dim Entrega As New Entrega
                                Dim TMoventra As New List(Of MovEntra)
                                Dim Cliente As New Clientes

                                funcao.RetornaEntregaELREBEX(xPEDIDO, Entrega, TMoventra, Cliente)

                                Dim IdEntrega As Long = 0
                                Dim NumEntrega As Long = 0
                                ' On this path the order goes straight to insertion, with no
                                ' dialog, no sound and no status post. The fourth flag is True
                                ' here and False on the polling path; its meaning lies in
                                ' InsereEntrega. Only a positive IdEntrega afterwards adds a grid
                                ' row.
                                NumEntrega = Entrega.InsereEntrega(Entrega, IdEntrega, TMoventra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, True, False, True, False, False, False, False, False, False, False, False)

                                If IdEntrega > 0 Then
                                    ' Rows imported by hand carry "Integração Manual - " before
                                    ' the order number and store no JSON column, unlike polled
                                    ' rows.
                                    DataGridView1.Rows.Add(False, "ELREBEX", "Integrada", NumEntrega, "OK", " ", " ", "OK", IdEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, xPEDIDO.NUMEROPEDIDO, " ", "Integração Manual - " & xPEDIDO.NUMEROPEDIDO, IIf(Entrega.RETIRARBALCAO = "S", True, False), "E")
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                End If
                            End If
                        Next
                    End If
                End If
            Else
                If fJaTransmitidoSolicitacaoDeAcesso = False Then
                    ' Sets TLS 1.2 before the first HTTPS request. ServicePointManager settings
                    ' apply to the whole process, not just this client.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim client22 As New RestClient("https://elrebex.com.br/api/consulta_atendimento.php?chave=" & VCINNDIChave)
                    Dim request22 = New RestRequest(Method.GET)
                    Dim response12 As IRestResponse = client22.Execute(request22)
                    StatusCode = response12.StatusCode
                    ' Hides the key as "***" in the logged URL, but writes the full response body
                    ' to the log.
                    DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, "https://elrebex.com.br/api/consulta_atendimento.php?chave=" & "***" & " - " & response12.StatusCode.ToString & " - " & response12.Content)
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()

                    ' A non-200 reply leaves the flag False, so the access request runs again on
                    ' the next call.
                    If StatusCode = 200 Then
                        fJaTransmitidoSolicitacaoDeAcesso = True
                        StatusDatasSolicitacao = RetornaSomenteNumero(response12.Content)
                    End If
                Else
                    ' Once access has been confirmed, later calls skip the request and act as if
                    ' it had returned 200 with "1". This is what lets every later call reach the
                    ' poll.
                    StatusCode = 200
                    StatusDatasSolicitacao = "1"
                End If

                ' The first call whose access check returns 200 only arms the poll.
                ' fFoiOkRequisicaoELREBEX is still True, so the ElseIf clears it and no orders are
                ' fetched. From the second call on, the check is skipped and every call polls. A
                ' non-200 access check leaves both flags alone, and the check repeats on the next
                ' call.
                If fJaTransmitidoSolicitacaoDeAcesso = True And fFoiOkRequisicaoELREBEX = False And (StatusCode >= 200 And StatusCode <= 205) Then
                    If mCstr(StatusDatasSolicitacao).Trim.Length >= 0 Or mCstr(StatusDatasSolicitacao) = "1" Then

                        Dim client1 As New RestClient("https://elrebex.com.br/api/consulta_pedidos_xml.php?chave=" & VCINNDIChave)
                        ' Sends a POST with no body; the key travels only in the query string.
                        Dim request1 = New RestRequest(Method.POST)
                        Dim response1 As IRestResponse = client1.Execute(request1)

                        If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                            DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, "https://elrebex.com.br/api/consulta_pedidos_xml.php?chave=" & "***" & " - " & response1.StatusCode.ToString & " - " & response1.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()

                            ' An empty body, or the literal throttling reply "[TEMPO MUITO CURTO
                            ' DE CONSULTA]", is logged above but never saved or parsed.
                            If response1.Content <> "[TEMPO MUITO CURTO DE CONSULTA]" And response1.Content.Trim.Length > 0 Then
                                If Not Directory.Exists(Application.StartupPath & "\ELREBEX") Then
                                    Directory.CreateDirectory(Application.StartupPath & "\ELREBEX")
                                End If

                                If Directory.Exists(Application.StartupPath & "\ELREBEX") Then
                                    ' Opens the file in append mode with a name built from the
                                    ' digits of the short date and time. Polls whose date and time
                                    ' strings match therefore add to the same file.
                                    Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\ELREBEX\Ped" & RetornaSomenteNumero(Now.ToShortDateString) & "_" & RetornaSomenteNumero(Now.ToShortTimeString) & ".XML", True)
                                        writer.WriteLine(response1.Content)
                                        writer.Close()
                                    End Using
                                End If

                                ArqJson = response1.Content

                                Dim Pedidos As List(Of ELREBEX.PEDIDO) = DesserializarELREBEX(ArqJson)

                                If Not Pedidos Is Nothing Then
                                    If Pedidos.Count > 0 Then
                                        For Each xPEDIDO In Pedidos
                                            ' Unlike the manual path, every order here, including
                                            ' the first, is skipped when PedidoJaProcessado
                                            ' reports it.
                                            If Not PedidoJaProcessado(xPEDIDO.NUMEROPEDIDO, "Q", xPEDIDO.NUMEROPEDIDO, Nothing) Then

                                                Dim Entrega As New Entrega
                                                Dim TMoventra As New List(Of MovEntra)
                                                Dim Cliente As New Clientes

                                                funcao.RetornaEntregaELREBEX(xPEDIDO, Entrega, TMoventra, Cliente)

                                                Dim IdEntrega As Long = 0
                                                Dim NumEntrega As Long = 0

                                                If File.Exists(Application.StartupPath & "\sino.wav") Then
                                                    ' Plays sino.wav in a loop if the file exists. The
                                                    ' alert keeps ringing while the dialog waits and
                                                    ' stops only at Audio.Stop after the decision.
                                                    My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                End If

                                                ' These assignments overwrite whatever
                                                ' RetornaEntregaELREBEX put into the same Cliente
                                                ' fields, so the dialog shows the delivery's own
                                                ' data.
                                                Cliente.CODIGO = Entrega.CLIENTE
                                                Cliente.BAIRRO = Entrega.BAIRRO
                                                Cliente.CELULAR = Entrega.CELULAR
                                                Cliente.CEP = Entrega.CEP
                                                Cliente.CIDADE = Entrega.Cidade
                                                Cliente.CPF = Entrega.cpf
                                                Cliente.EMAIL = Entrega.EMAIL
                                                Cliente.ENDER = Entrega.Endereco
                                                Cliente.ENDERENT = Entrega.Endereco
                                                Cliente.ESTADO = Entrega.UF
                                                Cliente.FONE = Entrega.FONE
                                                Cliente.NOME = Entrega.NOMCLIENTE
                                                Cliente.NUMERO = Entrega.NUMERO
                                                Cliente.OBSCLI = Entrega.OBSCLI

                                                Dim res As Integer = 0

                                                ' With AprovacaoAutomaticaIntegracao set, the dialog
                                                ' is skipped and the order is treated as accepted.
                                                If AprovacaoAutomaticaIntegracao Then
                                                    res = DialogResult.OK
                                                Else

                                                    Dim FrmExibePedido As New FrmExibePedido

                                                    FrmExibePedido.Text = "Pedido ELREBEX"
                                                    FrmExibePedido.XEntrega = Entrega
                                                    FrmExibePedido.TMoventra = TMoventra
                                                    FrmExibePedido.XCliente = Cliente
                                                    ' For VCodLoja 2296 or 2367, the dialog opens
                                                    ' minimized and without an owner; every other store
                                                    ' gets Me as its owner. The dialog is disposed right
                                                    ' after its result is read.
                                                    If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                        FrmExibePedido.WindowState = FormWindowState.Minimized
                                                        res = FrmExibePedido.ShowDialog()
                                                    Else
                                                        res = FrmExibePedido.ShowDialog(Me)
                                                    End If
                                                    FrmExibePedido.Dispose()
                                                End If

                                                My.Computer.Audio.Stop()

                                                If res = DialogResult.OK Then
                                                    ' ArqJson now holds this single order serialized
                                                    ' with Newtonsoft.Json. That JSON, not the raw
                                                    ' reply, is what goes into the grid row and the
                                                    ' IFood record.
                                                    ArqJson = Newtonsoft.Json.JsonConvert.SerializeObject(xPEDIDO)
                                                    ' The order is inserted only after it is approved. A
                                                    ' positive IdEntrega afterwards triggers the PREPARO
                                                    ' status post to the API.
                                                    NumEntrega = Entrega.InsereEntrega(Entrega, IdEntrega, TMoventra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, True, False, True, False, False, False, False, False, False, False, False)
                                                    If IdEntrega > 0 Then
                                                        Dim client As New RestSharp.RestClient("https://elrebex.com.br/api/status_pedido.php?status=PREPARO&chave=" & VCINNDIChave & "&numeropedido=" & xPEDIDO.NUMEROPEDIDO)
                                                        Dim request = New RestRequest(Method.POST)
                                                        Dim response As IRestResponse = client.Execute(request)

                                                        ' The grid row, the delivery display and the IFood
                                                        ' record with Situacao "T" are written only when the
                                                        ' status post returns 200 to 205. If the post fails,
                                                        ' only the request log gets a row, while the
                                                        ' delivery inserted above stays in place.
                                                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                                            DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, "https://elrebex.com.br/api/status_pedido.php?status=PREPARO&chave=" & "***" & "&numeropedido=" & xPEDIDO.NUMEROPEDIDO & " - " & response.StatusCode.ToString & " - " & response.Content)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

                                                            DataGridView1.Rows.Add(False, "ELREBEX", "Integrada", NumEntrega, "OK", " ", " ", "OK", IdEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, xPEDIDO.NUMEROPEDIDO, " ", xPEDIDO.NUMEROPEDIDO, IIf(Entrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)

                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                            Dim IFood As New IFood
                                                            IFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                            IFood.Motivo = ""
                                                            IFood.NumEntrega = IdEntrega
                                                            IFood.Situacao = "T"
                                                            IFood.IdEntrega = NumEntrega
                                                            IFood.AppDelivery = "Q"
                                                            IFood.Code = xPEDIDO.NUMEROPEDIDO
                                                            IFood.IdDelivery = xPEDIDO.NUMEROPEDIDO
                                                            IFood.PastaLeitura = ""
                                                            IFood.TipoLcto = "E"
                                                            IFood.JSon = ArqJson
                                                            IFood.InsereIFood(IFood)
                                                        Else
                                                            DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, "https://elrebex.com.br/api/status_pedido.php?status=PREPARO&chave=" & "***" & "&numeropedido=" & xPEDIDO.NUMEROPEDIDO & " - " & response.StatusCode.ToString & " - " & response.Content)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                        End If
                                                    End If
                                                Else


                                                    ' A rejected order gets a grid row shaded
                                                    ' PaleVioletRed with empty ids. Setting CurrentCell
                                                    ' to that row makes it the current one for
                                                    ' CancelarEntrega below.
                                                    DataGridView1.Rows.Add(False, "ELREBEX", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString & " " & Now.ToShortTimeString, xPEDIDO.NUMEROPEDIDO, "Pedido Rejeitado Com Senha Pelo Operador", xPEDIDO.NUMEROPEDIDO, False, " ")
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed

                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()

                                                    ' Stores the rejection with Situacao "R", zero ids
                                                    ' and the operator's reason. Unlike an accepted
                                                    ' order, no TipoLcto or JSon is set.
                                                    Dim IFood As New IFood
                                                    IFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                    IFood.Motivo = "Pedido Rejeitado Com Senha Pelo Operador"
                                                    IFood.NumEntrega = 0
                                                    IFood.Situacao = "R"
                                                    IFood.IdEntrega = 0
                                                    IFood.AppDelivery = "Q"
                                                    IFood.IdDelivery = xPEDIDO.NUMEROPEDIDO
                                                    IFood.Code = xPEDIDO.NUMEROPEDIDO
                                                    IFood.PastaLeitura = ""
                                                    IFood.InsereIFood(IFood)

                                                    ' CancelarEntrega acts on DataGridView1.CurrentRow,
                                                    ' so it must run after CurrentCell has moved to the
                                                    ' rejected row.
                                                    CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "ELREBEX", False, False, "")

                                                End If

                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' When the poll returns a status outside 200 to 205, the log gets the
                            ' status, its description and RestSharp's ErrorMessage, with the first
                            ' three cells coloured red.
                            DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, "https://elrebex.com.br/api/consulta_pedidos_xml.php?chave=" & "***" & "  - response1.StatusCode=" & response1.StatusCode.ToString & " - response1.StatusDescription=" & response1.StatusDescription & " - " & response1.ErrorMessage)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                            Me.Refresh()
                        End If
                    Else
                        DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, "Retorno API Ativa = 0 - Inativa")
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                        Me.Refresh()
                    End If
                ElseIf fJaTransmitidoSolicitacaoDeAcesso = True And fFoiOkRequisicaoELREBEX = True And (StatusCode >= 200 And StatusCode <= 205) Then
                    fFoiOkRequisicaoELREBEX = False
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a parse error, ends the whole call. Orders that come after
            ' the failing one in the same reply are not handled on this call.
            DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToShortTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try
    End Function


End Class
