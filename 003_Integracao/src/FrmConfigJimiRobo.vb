' Lets the user maintain the robot connection settings and move products between the local Produto
' table and the remote service. On load it reads the token and IP:port from Config into the text
' boxes, then fills DataGridItens with sale products; Button2 writes the text boxes back to
' Config. Button5 fetches the remote catalogue into DataGridItensJimiRobo and sets
' ConsultaItensJimiRoboExecutada. Button3 (POST checked local rows) and Button4 (DELETE checked
' remote rows) require that flag before they run. All three HTTP handlers build URLs from
' VIpPortaJimiRobo and VClientTokenJimiRobo rather than from the text boxes, and treat statuses
' 200 to 205 as success.
Imports System.Data.SqlClient
Imports RestSharp
Imports Newtonsoft.Json

Public Class FrmConfigJimiRobo

    ''' <summary>
    ''' Set only by Button5_Click after a 2xx reply and never reset in this form; Button3 and
    ''' Button4 refuse to run while it is False.
    ''' </summary>
    Public ConsultaItensJimiRoboExecutada As Boolean

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim xcmd As New SqlCommand
        Try
            ' With no Where clause, every row of Config receives the same token and address;
            ' ExecuteNonQuery returns the number of rows changed, which is zero only when Config
            ' is empty.
            xcmd.CommandText = "Update Config Set TokenJimiRobo=@TokenJimiRobo,IpPortaJimiRobo=@IpPortaJimiRobo"
            xcmd.Parameters.AddWithValue("@TokenJimiRobo", TxToken.Text)
            xcmd.Parameters.AddWithValue("@IpPortaJimiRobo", TxIPPorta.Text)
            xcmd.Connection = New SqlConnection(Module1.ConexaoTaltatix)
            xcmd.Connection.Open()
            If xcmd.ExecuteNonQuery <> 0 Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If
        Catch ex As Exception
            ' Rethrowing keeps only the message, and the Finally block still closes the
            ' connection.
            Throw New Exception(ex.Message)
        Finally
            xcmd.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigJimiRobo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim xcmd As New SqlCommand
        Try
            xcmd.CommandText = "Select TokenJimiRobo, IpPortaJimiRobo From Config"
            xcmd.Connection = New SqlConnection(Module1.ConexaoTaltatix)
            xcmd.Connection.Open()
            ' Only the first Config row is read; if the table is empty, the text boxes are left
            ' unchanged.
            Using rst As SqlDataReader = xcmd.ExecuteReader
                If rst.HasRows Then
                    rst.Read()
                    TxToken.Text = mCstr(rst("TokenJimiRobo"))
                    TxIPPorta.Text = mCstr(rst("IpPortaJimiRobo"))
                    rst.Close()
                End If
            End Using

            ' The first connection is closed before a new one is assigned, so the Finally block
            ' only has to close the second.
            xcmd.Connection.Close()
            xcmd.CommandText = "Select Codigo,Nome,Tipo,PVenda From Produto Where Finalidade like 'VENDA%'"
            xcmd.Connection = New SqlConnection(Module1.ConexaoTaltatix)
            xcmd.Connection.Open()
            Using rst As SqlDataReader = xcmd.ExecuteReader
                If rst.HasRows Then
                    While rst.Read
                        ' Column order matters because Button3 reads cell 0 as the check box, 1 as
                        ' code, 2 as name, 3 as type and 4 as price, so the grid columns must keep
                        ' this layout.
                        DataGridItens.Rows.Add(
                                        False,
                                        mCint(rst("Codigo"), 0),
                                        mCstr(rst("Nome")),
                                        mCstr(rst("Tipo")),
                                        FormatNumber(mCdec(RetornaValorFormatado(rst("PVenda"), False)), 2)
                                        )
                    End While
                End If
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            xcmd.Connection.Close()
        End Try

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' The grid is cleared before the request, so a failed or non-2xx call leaves the remote
        ' grid empty and shows no message.
        DataGridItensJimiRobo.Rows.Clear()

        If VIpPortaJimiRobo.Trim.Length > 0 And VClientTokenJimiRobo.Trim.Length > 0 Then
            Dim client As New RestClient(VIpPortaJimiRobo + "/thirdpartycontroller/v3/produto?token=" + VClientTokenJimiRobo)
            Dim request As New RestRequest(Method.GET)
            Dim response As IRestResponse = client.Execute(request)
            If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                ' The flag is set on any 2xx reply, even when the body holds no items or ok is
                ' False.
                ConsultaItensJimiRoboExecutada = True
                Dim RetornoPedido As JimiRobo.RetornoPedido = JsonConvert.DeserializeObject(Of JimiRobo.RetornoPedido)(response.Content)
                If RetornoPedido IsNot Nothing AndAlso RetornoPedido.ok AndAlso RetornoPedido.ret IsNot Nothing AndAlso RetornoPedido.ret.Count > 0 Then
                    For Each itmJimiRobo As JimiRobo.Item In RetornoPedido.ret
                        ' Type code "0" is shown as KG and any other code as UND; Button3 applies
                        ' the reverse mapping when uploading.
                        DataGridItensJimiRobo.Rows.Add(
                                        False,
                                        mCstr(itmJimiRobo.codigoProdutoErp),
                                        mCstr(itmJimiRobo.descricao),
                                        IIf(mCstr(itmJimiRobo.tipoProduto).Trim = "0", "KG", "UND"),
                                        FormatNumber(mCdec(RetornaValorFormatado(itmJimiRobo.preco, False)), 2)
                                        )
                    Next
                End If
            End If
        Else
            MsgBox("IP:Porta e/ou Token Não Definidos", vbCritical)
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If ConsultaItensJimiRoboExecutada Then
            If VIpPortaJimiRobo.Trim.Length > 0 And VClientTokenJimiRobo.Trim.Length > 0 Then
                ' ItensOk ends up holding the result of the last row sent; if no row qualifies, it
                ' stays False and the failure message appears.
                Dim ItensOk As Boolean = False
                For i As Integer = 0 To DataGridItens.Rows.Count - 1
                    ' A row is sent only when it is checked, has a positive code and has a
                    ' non-blank name; rows that fail this test are skipped without touching
                    ' ItensOk.
                    If DataGridItens.Rows(i).Cells(0).Value = True And mCint(DataGridItens.Rows(i).Cells(1).Value, 0) > 0 And mCstr(DataGridItens.Rows(i).Cells(2).Value).Trim.Length > 0 Then
                        'importar varios produtos
                        Dim client As New RestClient(VIpPortaJimiRobo + "/thirdpartycontroller/v3/produto?token=" + VClientTokenJimiRobo)
                        Dim request As New RestRequest(Method.POST)

                        request.AddHeader("Content-Type", "application/json")
                        ' Each qualifying row becomes its own POST carrying a single item, so
                        ' there is one HTTP call per product.
                        Dim myvar As New JimiRobo.Item
                        myvar.ativo = True
                        myvar.codigoBarras = DataGridItens.Rows(i).Cells(5).Value
                        myvar.codigoProdutoErp = DataGridItens.Rows(i).Cells(1).Value
                        myvar.descricao = DataGridItens.Rows(i).Cells(2).Value
                        myvar.preco = DataGridItens.Rows(i).Cells(4).Value 'unitario
                        ' For example, type "kg " trims and uppercases to KG and gives 0, while
                        ' "UND" or any other text gives 1.
                        myvar.tipoProduto = IIf(DataGridItens.Rows(i).Cells(3).Value.ToString().Trim().ToUpper() = "KG", 0, 1)

                        myvar.transformaEmLivre = False

                        request.AddParameter("application/json", JsonConvert.SerializeObject(myvar), ParameterType.RequestBody)

                        Dim cancelResponse As IRestResponse = client.Execute(request)
                        If cancelResponse.StatusCode >= 200 And cancelResponse.StatusCode <= 205 Then
                            ItensOk = True
                        Else
                            ItensOk = False
                            ' Stopping at the first rejected row leaves the earlier rows already
                            ' created on the remote side, and later checked rows are never
                            ' attempted.
                            Exit For
                        End If
                    End If
                Next

                If ItensOk Then
                    MsgBox("Operação Executa Com Sucesso", vbInformation)
                Else
                    MsgBox("Nenhuma Operação Executa", vbCritical)
                End If
            Else
                MsgBox("IP:Porta e/ou Token Não Definidos", vbCritical)
            End If
        Else
            MsgBox("Deverá Executar a Opção  LISTA ITENS antes de Executar Esta Função", vbCritical)
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        If ConsultaItensJimiRoboExecutada Then
            If VIpPortaJimiRobo.Trim.Length > 0 And VClientTokenJimiRobo.Trim.Length > 0 Then
                Dim ItensOk As Boolean = False
                For i As Integer = 0 To DataGridItensJimiRobo.Rows.Count - 1
                    ' Only checked rows are deleted, and the grid is not refreshed afterwards, so
                    ' Button5 must be run again to see the result.
                    If DataGridItensJimiRobo.Rows(i).Cells(0).Value = True Then
                        ' Cell 1 holds codigoProdutoErp as returned by the list call, and it is
                        ' appended to the v2 query string as is.
                        Dim codigoProdutoErp As String = DataGridItensJimiRobo.Rows(i).Cells(1).Value.ToString().Trim()
                        'remover os ja carregado
                        Dim client As New RestClient(VIpPortaJimiRobo + "/thirdpartycontroller/v2/produto?token=" + VClientTokenJimiRobo + "&codigoProdutoErp=" + codigoProdutoErp)
                        Dim request As New RestRequest(Method.DELETE)
                        request.AddHeader("Content-Type", "application/json")

                        Dim cancelResponse As IRestResponse = client.Execute(request)
                        If cancelResponse.StatusCode >= 200 And cancelResponse.StatusCode <= 205 Then
                            ItensOk = True
                        Else
                            ItensOk = False
                            ' As with the upload, the loop stops at the first rejected deletion,
                            ' and removals already made stay in effect.
                            Exit For
                        End If
                    End If
                Next

                If ItensOk Then
                    MsgBox("Operação Executa Com Sucesso", vbInformation)
                Else
                    MsgBox("Nenhuma Operação Executa", vbCritical)
                End If
            Else
                MsgBox("IP:Porta e/ou Token Não Definidos", vbCritical)
            End If
        Else
            MsgBox("Deverá Executar a Opção  LISTA ITENS antes de Executar Esta Função", vbCritical)
        End If
    End Sub

End Class
