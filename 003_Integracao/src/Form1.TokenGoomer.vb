' Obtains or renews the Goomer API session token that Form1 keeps in the shared XRetornoToken
' field. What happens depends on which tokens that field already holds: none means a full
' authorization with client credentials, and only a refresh token means a refresh call. After each
' successful exchange the new refresh token is persisted through Goomer.Funcoes.GravaRefreshToken.
' Callers receive True when a usable token is in place or was just obtained.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Resources
Imports System.Net
Imports TicketImp
Imports Newtonsoft.Json
Imports RestSharp
Imports JWT
Imports JWT.Builder
Imports JWT.Serializers
Imports JWT.Algorithms
Imports System.Security.Cryptography.X509Certificates
Imports System.Device.Location
Imports System.Management
Imports System.Drawing.Printing

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result starts as False and becomes True only on a branch that succeeds.
    ''' </summary>
    Public Function AutorizaTokenGoomer() As Boolean
        Dim retorno As Boolean
        Dim funcoes As New Goomer.Funcoes()
        ' Both tokens blank, after trimming, means there is no session yet, so the method
        ' authorizes from scratch.
        If mCstr(XRetornoToken.authToken).Trim().Length = 0 And mCstr(XRetornoToken.refreshToken).Trim().Length = 0 Then
            ' This sets the process-wide protocol to TLS 1.2 before any request, which affects
            ' every later connection in the process.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim client As RestClient
            ' Only the exact text "Produçao" selects the production host; any other selection
            ' targets the second host.
            If ComboBox2.Text = "Produçao" Then
                client = New RestClient("https://api-integration.goomer.app/auth/v1/authorize")
            Else
                client = New RestClient("https://api-integration.goomer.ninja/auth/v1/authorize")
            End If
            Dim request As New RestRequest(Method.POST)
            Dim envio As New Goomer.EnvioToken()
            request.AddHeader("Content-Type", "application/json")
            envio.clientId = VClientIdGoomer
            envio.clientSecret = VClientSecretGoomer
            envio.integrationToken = "YOUR_INTEGRATION_TOKEN"
            envio.storeId = VStoreIdGoomer
            request.AddParameter("undefined", JsonConvert.SerializeObject(envio), ParameterType.RequestBody)
            Dim response As IRestResponse = client.Execute(request)
            ' Any status from 200 to 205 counts as success, so 204 passes and 400 leaves the
            ' result False.
            If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                XRetornoToken = JsonConvert.DeserializeObject(Of Goomer.RetornoToken)(response.Content)
                ' Success also depends on persisting the refresh token; if saving fails, the
                ' method returns False even though a token was received.
                If funcoes.GravaRefreshToken(XRetornoToken.refreshToken) Then
                    retorno = True
                End If
            End If
        ElseIf mCstr(XRetornoToken.refreshToken).Length > 0 And mCstr(XRetornoToken.authToken).Length = 0 Then
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim clientRefresh As RestClient
            If ComboBox2.Text = "Produçao" Then
                clientRefresh = New RestClient("https://api-integration.goomer.app/auth/v1/refresh")
            Else
                clientRefresh = New RestClient("https://api-integration.goomer.ninja/auth/v1/refresh")
            End If
            Dim requestRefresh As New RestRequest(Method.POST)
            Dim envioRefresh As New Goomer.EnvioToken()
            requestRefresh.AddHeader("Content-Type", "application/json")
            Dim refresh As New Goomer.Refresh()
            refresh.refreshToken = mCstr(XRetornoToken.refreshToken)
            requestRefresh.AddParameter("undefined", JsonConvert.SerializeObject(refresh), ParameterType.RequestBody)
            Dim responseRefresh As IRestResponse = clientRefresh.Execute(requestRefresh)
            If CInt(responseRefresh.StatusCode) >= 200 And CInt(responseRefresh.StatusCode) <= 205 Then
                XRetornoToken = JsonConvert.DeserializeObject(Of Goomer.RetornoToken)(responseRefresh.Content)
                If funcoes.GravaRefreshToken(XRetornoToken.refreshToken) Then
                    retorno = True
                End If
            Else
                ' A rejected refresh clears the token both in memory and in storage, so the next
                ' call starts a full authorization.
                XRetornoToken.refreshToken = ""
                funcoes.GravaRefreshToken("")
                retorno = False
            End If
        Else
            ' An auth token is already present, so no request is made and True is returned without
            ' checking whether that token is still valid.
            retorno = True
        End If
        Return retorno
    End Function
End Class
