' Handles the dispatch button and the step that marks a delivery order as being prepared. The
' click handler pauses Timer1, checks that the grid has rows and that a courier is chosen, takes
' the courier id from the combo text and passes it to ExecutarExpedicao, then shows the success or
' error text. IniciarProducao gets a delivery app name and returns True at once for most listed
' apps. For one app it finds the stored order, gets a bearer token, posts a preparing status and
' then records situation "P" locally.
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.Management
Imports JWT
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Math
Imports Newtonsoft.Json.Linq
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Timer1 is off for the whole click and is turned back on in Finally, which also runs on the
    ''' early Exit Sub, so no path leaves it disabled. Each message box is wrapped by enabling
    ''' Timer2 before it and disabling it after, so Timer2 runs only while a box is open.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Timer1.Enabled = False
        Dim msgRetorno As String = ""
        Dim msgRetorno_Erro As String = ""

        Try
            ' An empty grid ends here with an error message, and ExecutarExpedicao is never
            ' called.
            If DataGridView1.Rows.Count > 0 Then
                Dim nIdEntregador As Long = 0

                ' A blank courier selection stops the click before any id is parsed.
                If ComboEntregador.Text.Trim.Length = 0 Then

                    Timer2.Enabled = True
                    MsgBox("Definir Entregador", MsgBoxStyle.Critical)
                    Timer2.Enabled = False

                    Exit Sub
                End If

                ' The id is the first five characters of the combo text, trimmed. For "00012 -
                ' ABC" that gives "00012" and so 12, with 0 passed to mCint as the fallback
                ' argument.
                nIdEntregador = mCint(Mid(ComboEntregador.Text, 1, 5).Trim(), 0)

                Timer2.Enabled = True
                ' Which of the two strings passed here is shown depends on the Boolean result.
                If ExecutarExpedicao(nIdEntregador, msgRetorno, msgRetorno_Erro) = True Then
                    MsgBox(msgRetorno, MsgBoxStyle.Information)
                    Timer2.Enabled = False
                Else
                    MsgBox(msgRetorno_Erro, MsgBoxStyle.Critical)
                    Timer2.Enabled = False
                End If
            Else
                Timer2.Enabled = True
                MsgBox("Nenhuma Entrega Existente Para Esta Operação", MsgBoxStyle.Critical)
                Timer2.Enabled = False
            End If
        Catch ex As Exception
            ' Any exception shows its message and still reaches Finally.
            Timer2.Enabled = True
            MsgBox(ex.Message)
            Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the named app needs no remote step, or when the remote status update
    ''' succeeded. Unknown names, failed calls or a thrown exception give False; after an exception
    ''' the function ends without a Return, so the Boolean default of False is returned.
    ''' </summary>
    Public Function IniciarProducao(ByVal NumPedidoDelivery As String, ByVal NomeDelivery As String, ByVal NumeroEntrega As Long, ByVal IdEntrega As String) As Boolean
        Try

            Dim retornoProducao As Boolean = False

            'IFOOD
            Dim retornoMsg As String = ""
            If NomeDelivery = "IFoodMerchant" Then
                retornoProducao = True
            ElseIf NomeDelivery = "Neemo" Then
                retornoProducao = True
            ElseIf NomeDelivery = "Wabiz" Then

                Dim ifoodIniciar As New IFood
                ' The order is looked up by its trimmed number with app code "W". Its PastaLeitura
                ' value is sent to the API as internalKey, so a blank value skips the whole remote
                ' step.
                ifoodIniciar = ifoodIniciar.RetornaIFood("", NumPedidoDelivery.Trim(), "W", "", "")

                If Not ifoodIniciar Is Nothing Then
                    If ifoodIniciar.PastaLeitura.Trim.Length > 0 Then
                        Dim Client As New RestSharp.RestClient("https://delivery.wabiz.com.br/api/v1/")
                        Dim Request As New RestSharp.RestRequest(Method.POST)

                        Request.Resource = "token"
                        Request.AddHeader("Accept", "application/json")
                        Request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                        ' This is a password grant using the stored login values, and only an OK
                        ' response is deserialized.
                        Request.AddParameter("grant_type", "password")
                        Request.AddParameter("username", VEmailLoginWabiz)
                        Request.AddParameter("password", VSenhaLoginWabiz)

                        Dim Response As IRestResponse = Client.Execute(Request)
                        If Response.StatusCode = System.Net.HttpStatusCode.OK Then

                            Dim retorno As Wabiz.RetornoToken = JsonConvert.DeserializeObject(Of Wabiz.RetornoToken)(Response.Content)

                            If Not retorno Is Nothing Then

                                If retorno.access_token.Length > 0 Then


                                    ' The access token is reused as the bearer header of the
                                    ' status request.
                                    retornoMsg = retorno.access_token

                                    Dim restClient As New RestClient()
                                    restClient.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")
                                    Dim request2 As New RestRequest(Method.POST)
                                    request2.Resource = "orders/status"
                                    request2.AddHeader("content-type", "application/x-www-form-urlencoded")
                                    request2.AddHeader("Authorization", "Bearer " + retornoMsg)
                                    request2.AddHeader("accept", "application/json")
                                    ' The form fields go as one prebuilt body string: the internal
                                    ' key, newOrderStatus=3, a customer notification flag, a
                                    ' preparing message and isProcessed.
                                    request2.AddParameter("undefined", "internalKey=" + ifoodIniciar.PastaLeitura.Trim + "&newOrderStatus=3&sendNotification=true&additionalMessage=Estamos Preparando Seu Pedido&isProcessed=true", ParameterType.RequestBody)
                                    Dim response2 As IRestResponse = restClient.Execute(request2)
                                    If (response2.StatusCode = System.Net.HttpStatusCode.OK) Then
                                        ' The local record is updated only after the API accepts
                                        ' the status. It is matched by IdEntrega, converted by
                                        ' mCint with fallback 0, and gets situation "P" and app
                                        ' code "W".
                                        Dim ifoodAtualizar As New IFood With {.Situacao = "P", .IdEntrega = mCint(IdEntrega, 0), .AppDelivery = "W"}
                                        ifoodAtualizar.AtualizarIFood(ifoodAtualizar)

                                        retornoProducao = True
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If

            ElseIf NomeDelivery = "ZENVAFEN" Then
                ' The remaining apps have no remote start step and are reported as started.
                retornoProducao = True
            ElseIf NomeDelivery = "Melrelio" Then
                retornoProducao = True
            ElseIf NomeDelivery = "DeliveryDireto" Then
                retornoProducao = True
            ElseIf NomeDelivery = "UberEats" Then
                retornoProducao = True
            ElseIf NomeDelivery = "UaiRango" Then
                retornoProducao = True
            ElseIf NomeDelivery = "ByFood" Then
                retornoProducao = True
            ElseIf NomeDelivery = "PediZap" Then
                retornoProducao = True
            ElseIf NomeDelivery = "AnotaAi" Then
                retornoProducao = True
            ElseIf NomeDelivery = "ELREBEX" Then
                retornoProducao = True
            ElseIf NomeDelivery = "PedZap" Then
                retornoProducao = True
            End If

            Return retornoProducao

        Catch ex As Exception
        End Try
    End Function

End Class
