' Runs store-level actions against external delivery platforms from the main form, and opens their
' configuration dialogs from the menu. For UaiRango, Button14 makes three chained HTTP calls: a
' service status check, then a login with the stored user token, then a request to link the store
' typed in TxToken using the bearer token from the login. For Meu Cardapio, the same button asks
' for a store name and an identifier through two FrmSenha dialogs and registers the store, then
' passes the returned client credentials to MeuCardapio.Funcoes. The iFood Merchant handlers share
' XTokenIFoodMerchant, which RetornaTokenIFoodMerchant fills, and ComboBox5, which ComboBox1 fills
' with the configured store ids; they list, delete or refresh interruptions and the token. Results
' go to DataGridRequisicao or to message boxes, and Timer1 is paused while a handler or modal
' dialog runs.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Security.Cryptography

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Constantes Gerais"
#End Region

#Region "Eventos"


    ''' <summary>
    ''' Chooses the platform from ComboBox4's text. Each platform branch ends in Exit Sub, so the
    ''' "no platform" message at the end appears only when the text matches neither "UaiRango" nor
    ''' "Meu Cardapio".
    ''' </summary>
    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click

        If ComboBox4.Text = "UaiRango" Then

            ' Both the configured user token and the store token typed in TxToken must be
            ' non-blank. The And operator evaluates both operands, which is harmless here because
            ' both are plain length checks.
            If VTokenUaiRango.Length > 0 And TxToken.Text.Trim.Length > 0 Then

                ' Step one of three: the status endpoint must report the service as active before
                ' any login is attempted.
                Dim client = New RestClient("https://www.uairango.com/api2/status")
                Dim request = New RestRequest(Method.GET)

                Dim response As IRestResponse = client.Execute(request)

                ' StatusCode is an HttpStatusCode enum compared as an integer, so only 200 to 205
                ' count as success. A transport failure, which leaves the status at 0, falls into
                ' the "Erro na Requisição" branch.
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then

                    Dim Resp = JsonConvert.DeserializeObject(Of UaiRango.StatusServico)(response.Content)

                    If Resp IsNot Nothing Then

                        If Resp.active = True Then
                            'Fazendo Login
                            Dim client1 = New RestClient("https://www.uairango.com/api2/login")
                            Dim request1 = New RestRequest(Method.POST)

                            request1.AddHeader("Content-Type", "application/json")

                            Dim dadosTokenLogin As New UaiRango.TokenLogin
                            ' Line feeds are stripped from the stored token before it is
                            ' serialized. A token saved with a trailing newline would otherwise be
                            ' sent with it inside the JSON value.
                            dadosTokenLogin.token = VTokenUaiRango.Replace(vbLf, "")
                            ' The JSON text is added as the raw request body. With
                            ' ParameterType.RequestBody, the "undefined" name is only a label and
                            ' is not sent as a field.
                            request1.AddParameter("undefined", JsonConvert.SerializeObject(dadosTokenLogin), ParameterType.RequestBody)
                            Dim response1 As IRestResponse = client1.Execute(request1)

                            If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then

                                Dim Resp1 = JsonConvert.DeserializeObject(Of UaiRango.Login)(response1.Content)

                                If Resp1 IsNot Nothing Then

                                    ' The login counts only when success is True and a non-blank
                                    ' token came back. AndAlso short-circuits, so token is not
                                    ' trimmed when success is False.
                                    If Resp1.success = True AndAlso Resp1.token.Trim.Length > 0 Then
                                        'Vinculando Estabelecimento
                                        Dim client2 = New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" & TxToken.Text.Trim.Replace(vbLf, ""))
                                        ' Step three: the link URL ends with the trimmed store
                                        ' token from TxToken, and the login token authorizes the
                                        ' call as a Bearer header.
                                        Dim request2 = New RestRequest(Method.POST)

                                        request2.AddHeader("Content-Type", "application/json")

                                        request2.AddHeader("Authorization", "Bearer " & Resp1.token.Trim)

                                        Dim response2 As IRestResponse = client2.Execute(request2)

                                        ' Unlike the status and login calls, this response's
                                        ' status code is not tested. The outcome depends only on
                                        ' whether the body deserializes to a non-null object, and
                                        ' the grid row then reports whatever success and message
                                        ' it carries.
                                        Dim Resp2 = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(response2.Content)

                                        If Resp2 IsNot Nothing Then

                                            ' Writes one row to DataGridRequisicao with the
                                            ' platform name, the current date and short time, and
                                            ' the success flag, message and store id. mCstr keeps
                                            ' null fields from breaking the concatenation.
                                            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToShortTimeString, "Sucesso: " & Resp2.success.ToString & " - Mensagem: " & mCstr(Resp2.message) & " - id-Estabelecimento: " & mCstr(Resp2.id_estabelecimento))

                                            ' Making the new last row current scrolls the grid to
                                            ' it. Refresh repaints at once because the handler
                                            ' runs on the UI thread.
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

                                            Me.Refresh()

                                        Else

                                            ' Timer2 is switched on only while the modal message
                                            ' box is open and off once it closes. Every message
                                            ' box in this form follows the same pattern.
                                            Timer2.Enabled = True
                                            MsgBox("Operação Não Executada Com Sucesso", vbCritical)
                                            Timer2.Enabled = False

                                        End If
                                    Else

                                        Timer2.Enabled = True
                                        MsgBox("Erro no Login", vbCritical)
                                        Timer2.Enabled = False

                                    End If

                                Else

                                    Timer2.Enabled = True
                                    MsgBox("Erro no Login", vbCritical)
                                    Timer2.Enabled = False

                                End If

                            Else

                                Timer2.Enabled = True
                                MsgBox("Erro no Login", vbCritical)
                                Timer2.Enabled = False

                            End If

                        Else

                            Timer2.Enabled = True
                            MsgBox("Serviço Não Ativo", vbCritical)
                            Timer2.Enabled = False

                        End If

                    Else

                        Timer2.Enabled = True
                        MsgBox("Serviço Não Ativo", vbCritical)
                        Timer2.Enabled = False

                    End If

                Else

                    Timer2.Enabled = True
                    MsgBox("Erro na Requisição do Serviço", vbCritical)
                    Timer2.Enabled = False

                End If

            Else

                Timer2.Enabled = True
                MsgBox("Token de Usuario e Token da Loja Não Definidos na Configuração UaiRango", vbCritical)
                Timer2.Enabled = False

            End If
            ' TxToken is cleared after every UaiRango attempt, whether it failed or succeeded, so
            ' a second click needs the store token typed again.
            TxToken.Text = ""
            Exit Sub

        End If

        If ComboBox4.Text = "Meu Cardapio" Then
            Dim Nome As String = ""
            ' FrmSenha is reused as a plain text prompt. Its result comes back through the shared
            ' XFrmSenha variable, not through the form instance.
            Dim Frm As New FrmSenha
            Frm.Label1.Text = "Digite o Nome da Loja"
            ' An empty string converts to a zero char, which turns masking off, so the store name
            ' is shown as it is typed.
            Frm.TxSenha.PasswordChar = ""
            Frm.Text = "Meu Cardapio"
            Frm.Timer1.Enabled = True
            Frm.ShowDialog()
            ' Nome takes XFrmSenha only when it is non-blank. Otherwise Nome stays empty and the
            ' check below rejects the request.
            If mCstr(XFrmSenha).Trim.Length > 0 Then
                Nome = XFrmSenha
            End If

            Dim Identificador As String = ""

            ' A fresh FrmSenha instance is built for the identifier prompt, with the same settings
            ' apart from the label.
            Frm = New FrmSenha
            Frm.Label1.Text = "Digite o Identificador da Loja"
            Frm.TxSenha.PasswordChar = ""
            Frm.Text = "Meu Cardapio"
            Frm.Timer1.Enabled = True
            Frm.ShowDialog()
            If mCstr(XFrmSenha).Trim.Length > 0 Then
                Identificador = XFrmSenha
            End If

            ' All three values are required: the name, the identifier and the configured base URL
            ' VUrlMeuCardapio. If any is blank, no HTTP call is made.
            If Nome.Trim.Length > 0 And Identificador.Trim.Trim.Length > 0 And VUrlMeuCardapio.Trim.Length > 0 Then
                Dim client = New RestClient(VUrlMeuCardapio & "/api/registre/")

                Dim request = New RestRequest(Method.POST)
                request.AddHeader("cache-control", "no-cache")
                request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                ' The form-encoded body is built by plain concatenation without URL encoding. For
                ' example, a name of "A&B" would be split into a field "nome=A" and a stray "B".
                request.AddParameter("undefined", "nome=" & Nome & "&identificador=" & Identificador & "&undefined=", ParameterType.RequestBody)
                Dim response As IRestResponse = client.Execute(request)

                If response.StatusCode >= 200 And response.StatusCode <= 205 Then

                    Dim Resp = JsonConvert.DeserializeObject(Of MeuCardapio.RetornoRegistroLoja)(response.Content)

                    If Resp IsNot Nothing Then

                        ' A registration is accepted only when sucesso is True and a data object
                        ' came back. AndAlso keeps data from being read when sucesso is False.
                        If Resp.sucesso = True AndAlso Resp.data IsNot Nothing Then

                            Timer2.Enabled = True
                            ' Shows the returned clientId, clientSecret and the service message to
                            ' the operator before they are saved. mCstr guards each value against
                            ' Nothing.
                            MsgBox("clientId= " & mCstr(Resp.data.clientId) & vbCrLf & "clientSecret= " & mCstr(Resp.data.clientSecret) & vbCrLf & "mensagem: " & mCstr(Resp.data.mensagem & vbCrLf & "Estes Dados Devem Ser Habilitados Pelo Meu Cardapio. Falar com Joana (+55 11 90000-0000)"), MsgBoxStyle.Information)
                            Timer2.Enabled = False

                            Dim Obj As New MeuCardapio.Funcoes

                            ' The credentials from the response are handed to
                            ' GravaDadosIntegracao, and its Boolean result chooses between the
                            ' success and "Nenhuma Operação" messages.
                            If Obj.GravaDadosIntegracao(Resp.data.clientId, Resp.data.clientSecret) = True Then

                                Timer2.Enabled = True
                                MsgBox("Operação Efetuada Com sucesso", MsgBoxStyle.OkOnly)
                                Timer2.Enabled = False

                            Else

                                Timer2.Enabled = True
                                MsgBox("Nenhuma Operação Realizada", MsgBoxStyle.Critical)
                                Timer2.Enabled = False

                            End If

                        Else

                            Timer2.Enabled = True
                            MsgBox("Serviço Não Ativo", MsgBoxStyle.Critical)
                            Timer2.Enabled = False

                        End If

                    Else

                        Timer2.Enabled = True
                        MsgBox("Serviço Não Ativo", MsgBoxStyle.Critical)
                        Timer2.Enabled = False

                    End If

                Else

                    Timer2.Enabled = True
                    MsgBox("Erro na Requisição do Serviço", MsgBoxStyle.Critical)
                    Timer2.Enabled = False

                End If

            Else

                Timer2.Enabled = True
                MsgBox("Nome e/ou Identificador da Loja Não Definidos na Configuração Meu Cardapio", MsgBoxStyle.Critical)
                Timer2.Enabled = False

            End If

            Exit Sub

        End If
        Timer2.Enabled = True
        MsgBox("Nenhuma Plataforma Selecionada. Nenhuma Operação Realizada", vbCritical)
        Timer2.Enabled = False
    End Sub


    ''' <summary>
    ''' Timer1 is stopped while the modal PedeAgora dialog is open and restarted after it closes.
    ''' The other menu handlers below follow the same pattern.
    ''' </summary>
    Private Sub PedeAgoraToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PedeAgoraToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmPedeAgora
        Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Guards the ComboBox2 choice behind the super-restricted password for the current CNPJ. If
    ''' the password does not match, the selection goes back to index 0.
    ''' </summary>
    Private Sub ComboBox2_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBox2.SelectionChangeCommitted

        Try
            Timer1.Enabled = False
            ' XFrmSenha is cleared first, so a value left over from an earlier prompt cannot
            ' satisfy the comparison below when the dialog is closed without input.
            XFrmSenha = ""
            Dim Frm = New FrmSenha
            Frm.CNPJ.Text = CNPJ
            Frm.CNPJ.Visible = True
            Frm.Text = "Senha Super Restrita"
            Frm.Timer1.Enabled = True
            Frm.ShowDialog()
            If XFrmSenha <> RetornaSenhaSuperRestrita(CNPJ) Then
                Timer2.Enabled = True
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                Timer2.Enabled = False
                ComboBox2.SelectedIndex = 0
            End If
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message)
            Timer2.Enabled = False
        Finally
            ' Finally restarts Timer1 whether the password matched, failed or threw.
            Timer1.Enabled = True
        End Try

    End Sub

    Private Sub GloriaFoodToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GloriaFoodToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmGloriaFood
        Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub MeuCardapioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MeuCardapioToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigMeuCardapio
        Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Deletes iFood Merchant interruptions for the store chosen in ComboBox5. TxIdInterrupcao has
    ''' to be filled in, but only its length is checked: the interruptions deleted are the listed
    ''' ones whose dates include today.
    ''' </summary>
    Private Sub Button4_Click_1(sender As Object, e As EventArgs) Handles Button4.Click
        Timer1.Enabled = False
        Try

            'Verificando se Alguma Integradora Foi Selecionada. Se Sim, Resgatando Dados.
            If ComboBox1.Text = "IFoodMerchant" Then

                ' Both the store id and the interruption id field must be non-blank. Otherwise
                ' each missing field gets its own message further down.
                If ComboBox5.Text.Trim.Length > 0 And TxIdInterrupcao.Text.Trim.Length > 0 Then

                    'INICIANDO PROCESSO DE OBTENÇÃO DO TOKEN
                    Dim XOK As Boolean = New IFoodMerchantAPI.Funcoes().RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "")

                    'SE TOKEN FOI OBTIDO COM SUCESSO
                    If XOK = True Then
                        ' Lists the store's interruptions with the access token that
                        ' RetornaTokenIFoodMerchant has just placed in XTokenIFoodMerchant. If
                        ' obtaining the token fails, the handler ends with no message.
                        Dim client As RestClient = New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & ComboBox5.Text.Trim & "/interruptions")
                        Dim request As RestRequest = New RestRequest(Method.GET)

                        'INCLUINDO CABEÇALHO PARA AUTORIZAÇÃO
                        request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)

                        'INCLUINDO CABEÇALHO PARA RECEBIMENTO DE RESPOSTA COMO APLICATION/JSON
                        request.AddHeader("accept", "application/json")

                        Dim response As IRestResponse = client.Execute(request)

                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                            'VERIFICANDO RESPOSTA E DETERMINANDO OBJETO CONFORME RESPOSTA. SE CONTÉM DADOS, DESERIALIZANDO
                            Dim Resp = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.Interrupcao))(response.Content)

                            If Resp IsNot Nothing Then

                                For Each Item In Resp

                                    ' Each side compares a Date with the text of today's short
                                    ' date, which VB converts to today at midnight. For example,
                                    ' start yesterday 10:00 and end tomorrow gives true on both
                                    ' sides, so the interruption is deleted. Start today 10:00 is
                                    ' later than midnight, so it fails the first test.
                                    If CDate(mCdate(Item.start)) <= Now.ToShortDateString And CDate(mCdate(Item.end)) >= Now.ToShortDateString Then

                                        'DELETANDO INTERRUPÇÃO
                                        Dim client1 As RestClient = New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & ComboBox5.Text & "/interruptions/" & Item.id.Trim)
                                        ' A separate DELETE request is sent for each matching
                                        ' interruption, and a message is shown only when that
                                        ' delete returns 200 to 205.
                                        Dim request1 As RestRequest = New RestRequest(Method.DELETE)
                                        request1.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)

                                        Dim response1 As IRestResponse = client1.Execute(request1)

                                        If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then

                                            Timer2.Enabled = True
                                            MsgBox("IFood Merchant - IdLoja " & ComboBox5.Text & " - Interrupção=" & Item.id.Trim & " - Deletada")
                                            Timer2.Enabled = False

                                        End If
                                    Else

                                    End If
                                Next

                            Else

                            End If

                        Else

                        End If

                    End If

                Else
                    ' The two checks are independent, so if both fields are blank the operator
                    ' sees two message boxes one after the other.
                    If ComboBox5.Text.Trim.Length = 0 Then
                        Timer2.Enabled = True
                        MsgBox("Id-Loja Não definido", vbCritical)
                        Timer2.Enabled = False
                    End If

                    If TxIdInterrupcao.Text.Trim.Length = 0 Then
                        Timer2.Enabled = True
                        MsgBox("Id-Interrupção Não definido", vbCritical)
                        Timer2.Enabled = False
                    End If

                End If
            Else

                Timer2.Enabled = True
                MsgBox("Nenhuma Plataforma Selecionada. Nenhuma Operação Realizada", vbCritical)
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
    ''' Rebuilds the store-id list each time the platform changes, from at most two configured iFood
    ''' Merchant ids. Blank ids are skipped, and any other platform leaves the list empty.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ComboBox5.Items.Clear()

        If ComboBox1.Text = "IFoodMerchant" Then
            'ID-LOJAS
            If VIdLoja1IFoodMerchant.Trim.Length > 0 Then
                ComboBox5.Items.Add(VIdLoja1IFoodMerchant)
            End If
            If VIdLoja2IFoodMerchant.Trim.Length > 0 Then
                ComboBox5.Items.Add(VIdLoja2IFoodMerchant)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the selected store's interruptions into DataGridRequisicao. A blank store id, a failed
    ''' token or a non-success response ends the handler silently.
    ''' </summary>
    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Timer1.Enabled = False
        Try

            'Verificando se Alguma Integradora Foi Selecionada. Se Sim, Resgatando Dados.
            If ComboBox1.Text = "IFoodMerchant" Then

                If ComboBox5.Text.Trim.Length > 0 Then

                    ' Passes False as the second argument, the same as the deletion handler.
                    Dim XOK As Boolean = New IFoodMerchantAPI.Funcoes().RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "")

                    'SE TOKEN FOI OBTIDO COM SUCESSO
                    If XOK = True Then
                        'LISTANDO O INTERRUPÇÃO
                        Dim client As RestClient = New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & ComboBox5.Text.Trim & "/interruptions")
                        Dim request As RestRequest = New RestRequest(Method.GET)

                        'INCLUINDO CABEÇALHO PARA AUTORIZAÇÃO
                        request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)

                        'INCLUINDO CABEÇALHO PARA RECEBIMENTO DE RESPOSTA COMO APLICATION/JSON
                        request.AddHeader("accept", "application/json")

                        Dim response As IRestResponse = client.Execute(request)

                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                            'VERIFICANDO RESPOSTA E DETERMINANDO OBJETO CONFORME RESPOSTA. SE CONTÉM DADOS, DESERIALIZANDO
                            Dim Resp = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.Interrupcao))(response.Content)

                            If Resp IsNot Nothing Then

                                For Each Item In Resp

                                    ' Entries with a blank id are skipped, so only interruptions
                                    ' with an id produce grid rows.
                                    If Item.id.Trim.Length > 0 Then

                                        ' Each row holds the store id, interruption id,
                                        ' description and start and end values as returned. The
                                        ' time part here uses the long format, so seconds appear,
                                        ' unlike the UaiRango row.
                                        DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IdLoja: " & ComboBox5.Text.Trim & " Id-Interrupção: " & Item.id & " - Descrição: " & Item.description & " - Inicio: " & Item.start & " - Final: " & Item.end)

                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

                                        Me.Refresh()

                                    End If

                                Next

                            Else

                            End If

                        Else

                        End If

                    End If

                Else

                End If
            Else

                Timer2.Enabled = True
                MsgBox("Nenhuma Plataforma Selecionada. Nenhuma Operação Realizada", vbCritical)
                Timer2.Enabled = False
            End If
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message, vbCritical)
            Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Calls RetornaTokenIFoodMerchant with True as the second argument, where the listing and
    ''' deletion handlers pass False, and reports only whether it returned True. Other platforms do
    ''' nothing.
    ''' </summary>
    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        Timer1.Enabled = False
        Try
            If ComboBox1.Text.Trim = "IFoodMerchant" Then
                If New IFoodMerchantAPI.Funcoes().RetornaTokenIFoodMerchant(XTokenIFoodMerchant, True, "") = True Then
                    Timer2.Enabled = True
                    MsgBox("Operação Efetuada Com Sucesso", vbInformation)
                    Timer2.Enabled = False
                Else
                    Timer2.Enabled = True
                    MsgBox("Operação Não Efetuada", vbCritical)
                    Timer2.Enabled = False
                End If
            End If

        Catch ex As Exception
            Timer2.Enabled = True
            ' ex.ToString is shown instead of ex.Message, so the operator sees the exception type
            ' and stack trace as well.
            MsgBox(ex.ToString, vbCritical)
            Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The couriers are loaded once, on the first click while the list is empty. Later clicks keep
    ''' the existing items until something clears them.
    ''' </summary>
    Private Sub ComboEntregador_Click(sender As Object, e As EventArgs) Handles ComboEntregador.Click
        'IFOOD
        If ComboEntregador.Items.Count = 0 Then

            CarregaEntregadores()

        End If
    End Sub

    Private Sub AmericanasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AmericanasToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigAmericanas
        Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub GoomerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GoomerToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigGoomer
        Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Unchecks column 0 in every row of DataGridView1. The cell value is converted to Boolean, so
    ''' a Nothing cell counts as False and is left as it is, while a value that cannot be converted
    ''' throws and is shown by the Catch. With no return type or Return, the function returns
    ''' Nothing.
    ''' </summary>
    Function RetiraSelecaoDasEntregas()
        Try
            For i = 0 To DataGridView1.Rows.Count - 1

                If DataGridView1.Rows(i).Cells(0).Value Then
                    DataGridView1.Rows(i).Cells(0).Value = False
                End If

            Next
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message)
            Timer2.Enabled = False
        End Try

    End Function

#End Region

End Class
