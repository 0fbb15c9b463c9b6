' Lists the stores registered on the delivery platform chosen in ComboBox3 and appends one red row
' per store to DataGridRequisicao. For AiqFome it runs the same token routine twice: once for the
' main credentials, kept in VToken, and once for the unit-1 credentials, kept in VToken1. Each run
' reuses a held token while it has more than 180 seconds left, otherwise refreshes it or logs in,
' then calls the store endpoint with a Bearer header. ComboBox2 picks production or sandbox hosts
' for every AiqFome call. For UaiRango it checks the service status, trades the stored token for a
' session token and lists establishments; for IFoodMerchant it gets a token through the Funcoes
' helper and lists merchants.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.Xml.Serialization
Imports RestSharp
Imports System.Management
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO.Ports
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.InteropServices
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every HTTP call here runs synchronously on the UI thread, so the form stays busy until all
    ''' requests for the chosen platform finish. No branch clears DataGridRequisicao, so each click
    ''' appends its rows after those already present.
    ''' </summary>
    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click

        Try

            ' Timer1 stays off for the whole click, and the Finally block turns it back on for
            ' every exit path, including exceptions.
            Timer1.Enabled = False
            
            ' The platform is chosen by exact text match on ComboBox3. Any other text, including
            ' an empty one, reaches the final Else and only shows a message.
            If ComboBox3.Text = "AiqFome" Then

                ' The main account is processed only when its user name, password, client ID and
                ' client secret are all non-empty; otherwise this block is skipped and the unit-1
                ' block below still runs. Length is read directly, so a Nothing value here throws
                ' and ends in the Catch.
                If VUserNameAiqFome.Length > 0 And VPassWordAiqFome.Length > 0 And VClientIDAiqFome.Length > 0 And VClientSecretAiqFome.Length > 0 Then

                    ' A held token is reused when its access token is non-blank and expires at
                    ' least 180 seconds from now. Example: expires_in 3600 received at 10:00:00
                    ' sets DataHoraExpira to 11:00:00, so the token is reused up to 10:57:00 and
                    ' refreshed after that.
                    If VToken IsNot Nothing Then
                        If VToken.data IsNot Nothing Then
                            If VToken.data.access_token.Trim.Length <> 0 Then
                                If VToken.data.DataHoraExpira >= Now.AddSeconds(180) Then
                                    GoTo TokenValido
                                End If
                            End If
                        End If
                    End If

                    ' These parameterless instances are only starting values; one of the two
                    ' request shapes below replaces them before the send at AQUI.
                    Dim ClientToken As New RestClient()
                    Dim RequestToken As New RestRequest()
                    Dim sToken As New Integracao.AiqFome.TokenEnvio

                    ' Refresh path: a token that exists but is within 180 seconds of expiry is
                    ' renewed at the refresh endpoint. The stored refresh_token goes in a
                    ' RefreshToken header, and the user name and password go in the JSON body.
                    If VToken IsNot Nothing Then
                        If VToken.data IsNot Nothing Then
                            If VToken.data.access_token.Trim.Length > 0 Then
                                If VToken.data.DataHoraExpira < Now.AddSeconds(180) Then
                                    ' Only the exact text "Produçao" selects the production host;
                                    ' any other value, including an empty one, selects the sandbox
                                    ' host.
                                    If ComboBox2.Text = "Produçao" Then
                                        ClientToken = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token/refresh")
                                    Else
                                        ClientToken = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token/refresh")
                                    End If
                                    RequestToken = New RestRequest(Method.POST)

                                    RequestToken.AddHeader("Content-Type", "application/json")

                                    sToken.username = VUserNameAiqFome
                                    sToken.password = VPassWordAiqFome

                                    RequestToken.AddParameter("Accept", JsonConvert.SerializeObject(sToken), ParameterType.RequestBody)
                                    RequestToken.AddHeader("RefreshToken", VToken.data.refresh_token)
                                    ' Jumping to AQUI sends this refresh request without
                                    ' evaluating the login block below.
                                    GoTo AQUI
                                End If
                            End If
                        End If
                    End If

                    ' Login path: taken when there is no token object, no data, or an empty access
                    ' token, which includes a token cleared by an earlier failed response. The
                    ' client credentials go in a Basic header, and the user name and password go
                    ' in the JSON body.
                    If VToken Is Nothing OrElse VToken.data Is Nothing OrElse mCstr(VToken.data.access_token).Length = 0 Then
                        If ComboBox2.Text = "Produçao" Then
                            ClientToken = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token")
                        Else
                            ClientToken = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token")
                        End If

                        RequestToken = New RestRequest(Method.POST)

                        sToken.username = VUserNameAiqFome
                        sToken.password = VPassWordAiqFome
                        ' Example: client ID "abc" and secret "xyz" give "abc:xyz", and its UTF-8
                        ' bytes encode to "YWJjOnh5eg==", which follows "Basic " in the header.
                        Dim merchantStr As String = VClientIDAiqFome & ":" & VClientSecretAiqFome
                        Dim merchant As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(merchantStr))

                        RequestToken.AddHeader("Content-Type", "application/json")
                        RequestToken.AddHeader("Accept", "application/json")
                        RequestToken.AddHeader("Authorization", "Basic " + merchant)
                        RequestToken.AddHeader("Aiq-User-Agent", "taltatix (suporte@taltatix.example)")

                        RequestToken.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(sToken), ParameterType.RequestBody)

                    End If
' Both the refresh request and the login request are sent from here, so the response handling
' below is shared by both paths.
AQUI:
                    Dim RTToken As IRestResponse = ClientToken.Execute(RequestToken)

                    ' Any status from 200 to 205 counts as success. The deserialized body replaces
                    ' VToken entirely, so the next refresh uses whatever refresh_token this
                    ' response returned.
                    If RTToken.StatusCode >= 200 And RTToken.StatusCode <= 205 Then

                        ' When the status is not a success, the held access token is cleared, so
                        ' the store request below is skipped and the next call logs in again.
                        VToken = JsonConvert.DeserializeObject(Of Integracao.AiqFome.TokenResposta)(RTToken.Content)

                        If VToken IsNot Nothing AndAlso VToken.data IsNot Nothing Then
                            ' expires_in is read as seconds and turned into an absolute local
                            ' time, which the 180-second reuse and refresh checks compare against
                            ' Now on later clicks.
                            VToken.data.DataHoraExpira = Now.AddSeconds(VToken.data.expires_in)
                        End If
                    Else
                        If VToken IsNot Nothing AndAlso VToken.data IsNot Nothing Then VToken.data.access_token = ""
                    End If
TokenValido:
                    ' Reached either by the reuse jump or after the token call. The store list is
                    ' requested only if a non-blank access token is held at this point, so a
                    ' failed login or refresh skips the listing without any message.
                    If VToken IsNot Nothing AndAlso VToken.data IsNot Nothing AndAlso mCstr(VToken.data.access_token).Trim.Length > 0 Then

                        Dim Client As New RestClient

                        If ComboBox2.Text = "Produçao" Then
                            Client = New RestClient("https://purple-box.aiqfome.com/alfredo/store")
                        Else
                            Client = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store")
                        End If


                        Dim Request As New RestRequest(Method.GET)

                        Request.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                        Request.AddHeader("Content-Type", "application/json")
                        Request.AddHeader("Accept", "application/json")
                        Request.AddHeader("Aiq-User-Agent", "taltatix (suporte@taltatix.example)")

                        Dim RT As IRestResponse = Client.Execute(Request)

                        ' A response outside 200 to 205 adds no rows and shows nothing.
                        If RT.StatusCode >= 200 And RT.StatusCode <= 205 Then
                            Dim Json As Integracao.AiqFome.stores = JsonConvert.DeserializeObject(Of Integracao.AiqFome.stores)(RT.Content)

                            If Json IsNot Nothing Then
                                If Json.data IsNot Nothing Then
                                    ' Each store becomes one row with three cells: the platform
                                    ' label, the current local date and time, and a text joining
                                    ' id, name and city-UF.
                                    For Each rstore As Integracao.AiqFome.DataStore In Json.data
                                        DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString() + " " + Now.ToLongTimeString(), "IdLoja: " + rstore.id + "  -  " + "Nome Loja: " + rstore.name + "  -  " + "Cidade-UF: " + rstore.city_name + "-" + rstore.uf)
                                        ' Making the last row current is what lets the next three
                                        ' lines colour the row just added through CurrentRow.
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                        ' Repainting after each row lets the grid show progress
                                        ' while the synchronous loop holds the UI thread.
                                        Me.Refresh()
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If

                '---------------------------UNIT 1-----------------------------
                If VUserName1AiqFome.Length > 0 And VPassWord1AiqFome.Length > 0 And VClientIDAiqFome.Length > 0 And VClientSecretAiqFome.Length > 0 Then

                    ' Same flow as the main account, but with the unit-1 user name and password
                    ' and its own token in VToken1. The client ID and secret are shared with the
                    ' main account, and this block runs whether or not the main one succeeded.
                    If VToken1 IsNot Nothing Then
                        If VToken1.data IsNot Nothing Then
                            If VToken1.data.access_token.Trim.Length <> 0 Then
                                If VToken1.data.DataHoraExpira >= Now.AddSeconds(180) Then
                                    GoTo TokenValidoU1
                                End If
                            End If
                        End If
                    End If

                    Dim ClientToken As New RestClient()
                    Dim RequestToken As New RestRequest()
                    Dim sToken As New Integracao.AiqFome.TokenEnvio

                    If VToken1 IsNot Nothing Then
                        If VToken1.data IsNot Nothing Then
                            If VToken1.data.access_token.Trim.Length > 0 Then
                                If VToken1.data.DataHoraExpira < Now.AddSeconds(180) Then
                                    If ComboBox2.Text = "Produçao" Then
                                        ClientToken = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token/refresh")
                                    Else
                                        ClientToken = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token/refresh")
                                    End If
                                    RequestToken = New RestRequest(Method.POST)

                                    RequestToken.AddHeader("Content-Type", "application/json")

                                    sToken.username = VUserName1AiqFome
                                    sToken.password = VPassWord1AiqFome

                                    RequestToken.AddParameter("Accept", JsonConvert.SerializeObject(sToken), ParameterType.RequestBody)
                                    RequestToken.AddHeader("RefreshToken", VToken1.data.refresh_token)
                                    GoTo U1AQUI
                                End If
                            End If
                        End If
                    End If

                    If VToken1 Is Nothing OrElse VToken1.data Is Nothing OrElse mCstr(VToken1.data.access_token).Length = 0 Then
                        If ComboBox2.Text = "Produçao" Then
                            ClientToken = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token")
                        Else
                            ClientToken = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token")
                        End If

                        RequestToken = New RestRequest(Method.POST)

                        sToken.username = VUserName1AiqFome
                        sToken.password = VPassWord1AiqFome
                        Dim merchantStr As String = VClientIDAiqFome & ":" & VClientSecretAiqFome
                        Dim merchant As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(merchantStr))

                        RequestToken.AddHeader("Authorization", "Basic " + merchant)
                        RequestToken.AddHeader("Content-Type", "application/json")
                        RequestToken.AddHeader("Accept", "application/json")
                        RequestToken.AddHeader("Aiq-User-Agent", "taltatix (suporte@taltatix.example)")

                        RequestToken.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(sToken), ParameterType.RequestBody)

                    End If
U1AQUI:
                    Dim RTToken As IRestResponse = ClientToken.Execute(RequestToken)

                    ' Unlike the main block, only 200 and 201 count as success here. Any other
                    ' status, including 202 to 205, clears the unit-1 access token, so the next
                    ' click logs in again.
                    If RTToken.StatusCode = HttpStatusCode.OK Or RTToken.StatusCode = HttpStatusCode.Created Then

                        VToken1 = JsonConvert.DeserializeObject(Of Integracao.AiqFome.TokenResposta)(RTToken.Content)

                        If VToken1 IsNot Nothing AndAlso VToken1.data IsNot Nothing Then
                            VToken1.data.DataHoraExpira = Now.AddSeconds(VToken1.data.expires_in)
                        End If
                    Else
                        If VToken1 IsNot Nothing AndAlso VToken1.data IsNot Nothing Then VToken1.data.access_token = ""
                    End If
TokenValidoU1:
                    ' Unit-1 stores get the same "AiqFome" label as the main account's, so the
                    ' grid rows do not show which account a store came from.
                    If VToken1 IsNot Nothing AndAlso VToken1.data IsNot Nothing AndAlso mCstr(VToken1.data.access_token).Trim.Length > 0 Then

                        Dim Client As New RestClient

                        If ComboBox2.Text = "Produçao" Then
                            Client = New RestClient("https://purple-box.aiqfome.com/alfredo/store")
                        Else
                            Client = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store")
                        End If


                        Dim Request As New RestRequest(Method.GET)

                        Request.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                        Request.AddHeader("Content-Type", "application/json")
                        Request.AddHeader("Accept", "application/json")
                        Request.AddHeader("Aiq-User-Agent", "taltatix (suporte@taltatix.example)")

                        Dim RT As IRestResponse = Client.Execute(Request)

                        If RT.StatusCode >= 200 And RT.StatusCode <= 205 Then
                            Dim Json As Integracao.AiqFome.stores = JsonConvert.DeserializeObject(Of Integracao.AiqFome.stores)(RT.Content)

                            If Json IsNot Nothing Then
                                If Json.data IsNot Nothing Then
                                    For Each rstore As Integracao.AiqFome.DataStore In Json.data
                                        DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString() + " " + Now.ToLongTimeString(), "IdLoja: " + rstore.id + "  -  " + "Nome Loja: " + rstore.name + "  -  " + "Cidade-UF: " + rstore.city_name + "-" + rstore.uf)
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                        Me.Refresh()
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If

            ElseIf ComboBox3.Text = "UaiRango" Then

                ' When no UaiRango token is configured, nothing is requested and no message is
                ' shown.
                If VTokenUaiRango.Length > 0 Then

                    ' The status endpoint is queried first, without credentials. Login is
                    ' attempted only when the service reports active = True.
                    Dim ClientCheck As New RestClient("https://www.uairango.com/api2/status")
                    Dim RequestCheck As New RestRequest(Method.GET)
                    Dim RTCheck As IRestResponse = ClientCheck.Execute(RequestCheck)

                    If RTCheck.StatusCode >= 200 And RTCheck.StatusCode <= 205 Then

                        Dim Json As Integracao.UaiRango.StatusServico = JsonConvert.DeserializeObject(Of Integracao.UaiRango.StatusServico)(RTCheck.Content)

                        If Json IsNot Nothing Then
                            If Json.active = True Then

                                Dim ClientLogin As New RestClient("https://www.uairango.com/api2/login")
                                Dim RequestLogin As New RestRequest(Method.POST)

                                RequestLogin.AddHeader("Content-Type", "application/json")

                                Dim Login As New Integracao.UaiRango.TokenLogin

                                ' The configured token is exchanged for a session token. The
                                ' session token is used only for this one listing and is not
                                ' stored, so every click logs in again.
                                Login.token = VTokenUaiRango

                                RequestLogin.AddParameter("undefined", JsonConvert.SerializeObject(Login), ParameterType.RequestBody)

                                Dim RT As IRestResponse = ClientLogin.Execute(RequestLogin)

                                If RT.StatusCode >= 200 And RT.StatusCode <= 205 Then
                                    Dim JsonLogin As Integracao.UaiRango.Login = JsonConvert.DeserializeObject(Of Integracao.UaiRango.Login)(RT.Content)
                                    If JsonLogin IsNot Nothing Then
                                        If JsonLogin.success = True Then
                                            ' A successful login must also return a non-blank
                                            ' token; it is trimmed before going into the Bearer
                                            ' header.
                                            If JsonLogin.token.Trim.Length > 0 Then
                                                Dim ClientGetEstab As New RestClient("https://www.uairango.com/api2/auth/estabelecimentos")
                                                Dim RequestGetEstab As New RestRequest(Method.GET)

                                                RequestGetEstab.AddHeader("Authorization", "Bearer " + JsonLogin.token.Trim)

                                                Dim RTGetEstab As IRestResponse = ClientGetEstab.Execute(RequestGetEstab)

                                                If RTGetEstab.StatusCode >= 200 And RTGetEstab.StatusCode <= 205 Then
                                                    ' The establishments body is read as a bare JSON
                                                    ' array, not wrapped in a data object as in the
                                                    ' AiqFome store response.
                                                    Dim JsonEstab As List(Of Integracao.UaiRango.Estabelecimento) = JsonConvert.DeserializeObject(Of List(Of Integracao.UaiRango.Estabelecimento))(RTGetEstab.Content)

                                                    If JsonEstab IsNot Nothing Then
                                                        For Each rstore As Integracao.UaiRango.Estabelecimento In JsonEstab
                                                            ' UaiRango rows show only the establishment id and
                                                            ' name.
                                                            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString() + " " + Now.ToLongTimeString(), "IdLoja: " + rstore.id_estabelecimento + "  -  " + "Nome Loja: " + rstore.nome)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                                            Me.Refresh()
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf ComboBox3.Text = "IFoodMerchant" Then

                ' RetornaTokenIFoodMerchant decides whether to go on. After it returns True, the
                ' merchant call reads accessToken from XTokenIFoodMerchant.
                Dim IFoodMerchant As New Integracao.IFoodMerchantAPI.Funcoes

                If IFoodMerchant.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "") Then

                    ' SecurityProtocol is a process-wide static setting, so this assignment
                    ' replaces any protocols enabled before and applies to all later connections
                    ' in the application, not only this call.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    Dim Client As New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants")
                    Dim Request As New RestRequest(Method.GET)

                    Request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)

                    Dim RT As IRestResponse = Client.Execute(Request)

                    If RT.StatusCode >= 200 And RT.StatusCode <= 205 Then
                        ' Merchants come back as a bare JSON array, and each entry yields a row
                        ' with its id and name.
                        Dim Json As List(Of Integracao.IFoodMerchantAPI.Merchant) = JsonConvert.DeserializeObject(Of List(Of Integracao.IFoodMerchantAPI.Merchant))(RT.Content)

                        If Json IsNot Nothing Then
                            For Each rstore As Integracao.IFoodMerchantAPI.Merchant In Json
                                DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString() + " " + Now.ToLongTimeString(), "IdLoja: " + rstore.id + "  -  " + "Nome Loja: " + rstore.name)
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                Me.Refresh()
                            Next
                        End If
                    End If
                Else
                    '-----Falha na Autenticaçao
                End If
            Else
                ' Timer2 is on only while the modal message box is open, since MsgBox blocks until
                ' the user closes it. The error handler below wraps its message the same way.
                Timer2.Enabled = True
                MsgBox("Nenhuma Plataforma Selecionada. Nenhuma Operação Realizada", MsgBoxStyle.Critical)
                Timer2.Enabled = False
            End If

        Catch ex As Exception
            ' Any exception from the requests, deserialization or grid updates ends the click
            ' here. Rows already added stay in the grid, and later accounts or stores are not
            ' processed.
            Timer2.Enabled = True
            MsgBox(ex.Message)
            Timer2.Enabled = False
        Finally
            ' Runs on every exit, so Timer1 resumes after an error or an unselected platform as
            ' well.
            Timer1.Enabled = True
        End Try

    End Sub

End Class
