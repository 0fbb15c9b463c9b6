' Sends a merchant's answer to a customer's cancellation request for a delivery order to the iFood
' merchant order API. Both functions act only for the "IFoodMerchant" channel and follow the same
' path. They make sure the shared XTokenIFoodMerchant holds a usable token, take the order ID from
' OrderId or else from column 10 of a DataGridView1 row, and POST an empty body with a bearer
' header. One endpoint refuses the cancellation and the other accepts it, and each returns True
' only for a reply status from 200 to 205.
Imports System.Data.SqlClient
Imports System.Net
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Function NegarCancelarEntrega(ByVal Indice As Integer, ByVal XMotivo As String, NomeDelivery As String, Optional ByVal AtualizarRegIFood As Boolean = True, Optional ByVal CancelarRegEntrega As Boolean = True, Optional OrderId As String = "") As Boolean
        Try
            Dim Negado As Boolean = False
            If NomeDelivery = "IFoodMerchant" Then
                Dim XIFoodMerchantFunc As New IFoodMerchantAPI.Funcoes
                'Atualiza Token
                Dim XTokenOk As Boolean = False
                ' The token is refreshed when the access or refresh token is blank or expires
                ' within ten minutes. For example, an expiry of 12:05 checked at 12:00 gives 12:05
                ' <= 12:10, so a refresh runs. If the refresh fails, no request is sent and the
                ' result stays False.
                If mCstr(XTokenIFoodMerchant.accessToken).Trim.Length = 0 OrElse mCstr(XTokenIFoodMerchant.refreshToken).Trim.Length = 0 OrElse mCdateTime(XTokenIFoodMerchant.DataExpiracao) <= Now.AddMinutes(10) Then
                    If XIFoodMerchantFunc.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "") = True Then
                        XTokenOk = True
                    End If
                Else
                    XTokenOk = True
                End If
                'FIM

                If XTokenOk = True And (Indice >= 0 Or OrderId.Trim.Length > 0) Then
                    Dim IdOrdemDelivery As String = ""
                    If OrderId.Trim.Length > 0 Then
                        IdOrdemDelivery = OrderId.Trim
                    Else
                        ' The row must exist and cell 10 must hold a value, otherwise the
                        ' exception ends in the Catch.
                        IdOrdemDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    End If
                    ' This is a process-wide setting, so it also applies to later requests such as
                    ' the one in AceitarCancelarEntrega.
                    ServicePointManager.SecurityProtocol = CType(((3072) Or (48)), SecurityProtocolType)
                    Dim client = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & IdOrdemDelivery & "/denyCancellation")
                    Dim request = New RestRequest(Method.POST)
                    request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                    request.AddHeader("Content-Type", "application/json")
                    Dim response As IRestResponse = client.Execute(request)
                    ' Any other status code, including redirects and errors, leaves the result
                    ' False.
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        Negado = True
                    End If

                End If

            End If
            ' When an exception is caught, execution falls off the end and Visual Basic returns
            ' the default False.
            Return Negado
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Same flow as NegarCancelarEntrega except for the endpoint, and Indice is a Long that is
    ''' narrowed with CInt to read the grid row.
    ''' </summary>
    Public Function AceitarCancelarEntrega(ByVal Indice As Long, ByVal XMotivo As String, NomeDelivery As String, Optional ByVal AtualizarRegIFood As Boolean = True, Optional ByVal CancelarRegEntrega As Boolean = True, Optional OrderId As String = "") As Boolean
        Try
            Dim Cancelado As Boolean = False
            If NomeDelivery = "IFoodMerchant" Then
                Dim XIFoodMerchantFunc As New IFoodMerchantAPI.Funcoes
                'Atualiza Token
                Dim XTokenOk As Boolean = False
                If mCstr(XTokenIFoodMerchant.accessToken).Trim.Length = 0 OrElse mCstr(XTokenIFoodMerchant.refreshToken).Trim.Length = 0 OrElse mCdateTime(XTokenIFoodMerchant.DataExpiracao) <= Now.AddMinutes(10) Then
                    If XIFoodMerchantFunc.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "") = True Then
                        XTokenOk = True
                    End If
                Else
                    XTokenOk = True
                End If
                'FIM

                If XTokenOk = True And (Indice >= 0 Or OrderId.Trim.Length > 0) Then
                    Dim IdOrdemDelivery As String = ""
                    If OrderId.Trim.Length > 0 Then
                        IdOrdemDelivery = OrderId.Trim
                    Else
                        IdOrdemDelivery = DataGridView1.Rows(CInt(Indice)).Cells(10).Value.ToString.Trim
                    End If
                    ' No security protocol is set here, so the request uses whatever
                    ' ServicePointManager holds at that moment.
                    Dim client = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & IdOrdemDelivery & "/acceptCancellation")
                    Dim request = New RestRequest(Method.POST)
                    request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                    request.AddHeader("Content-Type", "application/json")
                    Dim response As IRestResponse = client.Execute(request)
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        Cancelado = True
                    End If

                End If

            End If
            Return Cancelado
        Catch ex As Exception
        End Try
    End Function

End Class
