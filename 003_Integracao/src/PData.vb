' Two SQL Server data classes: PData inserts a payment entry tied to a card and to today's cash
' register row, and Cartao reads a single card row by its number. Both build the card key the same
' way, trimming the number and passing it through ColocaEspaco with width 4, so it must match the
' padded form stored in the Cartao table. Each method opens its own connection from
' ConexaoTaltatix, closes it in Finally, and rethrows any failure as a plain Exception carrying
' only the original message.
Imports System.Collections.Generic
Imports System.Data.SqlClient

Public Class PData
    Public Property IdPdata As Int32 = 0
    Public Property EMPRESA As Char = ""
    Public Property CLIENTE As Int32 = 0
    Public Property TIPO As String = ""
    Public Property TICKET As String = ""
    Public Property VALOR As Double = 0
    Public Property RELAT As String = ""
    Public Property DEST As String = ""
    Public Property OPERAD As String = ""
    Public Property CARTAO As String = ""
    Public Property DATAP As String = ""
    Public Property Operacao As Char = ""
    Public Property IDCAIXA As Int32 = 0
    Public Property IDUDATA As Int32 = 0
    Public Property DESCRICAO As String = ""
    Public Property DescricaoPagto As String = ""
    Public Property DescricaoCliente As String = ""
    Public Property GNF As String = ""
    Public Property BAIXA As Char = ""

    Sub New()

    End Sub
    ''' <summary>
    ''' Most inserted values come from the parameters, but Operad and IdCaixa come from the Caixa
    ''' row whose DataCaixa is today, DataP is the server's GetDate(), and Cartao is the card key
    ''' followed by its Sequencia right-aligned in four characters, so sequence 7 gives three spaces
    ''' then "7". If there is no Caixa row for today or no matching card, the SELECT yields no rows,
    ''' nothing is inserted and the result is False. Each Caixa row dated today produces its own
    ''' inserted row.
    ''' </summary>
    Public Function InserePdata(ByVal XPData As PData) As Boolean
        Dim cmdP As New SqlClient.SqlCommand

        Try

            cmdP.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmdP.Connection.Open()
            ' DMY makes the style 103 text (dd/mm/yyyy) convert back to DateTime correctly, giving
            ' today's date at midnight to compare with DataCaixa.
            cmdP.CommandText = "Set DateFormat DMY " &
            "Insert Into PData(EMPRESA,CLIENTE,Tipo,Valor,Operad,Cartao,DataP,Operacao,IdCaixa,Descricao,DescricaoPagto,DescricaoCliente,Baixa) " &
            "Select @EMPRESA,@CLIENTE,@Tipo,@Valor,A.Operad,B.Cartao+Right(Space(4) + Ltrim(Rtrim(Convert(Varchar(4),B.Sequencia))),4),GetDate(),@Operacao,A.IdCaixa,@Descricao,@DescricaoPagto,@DescricaoCliente,@Baixa " &
            "From Caixa A, Cartao B " &
            "Where A.DataCaixa=Convert(DateTime,Convert(VarChar(20),GetDate(),103)) And " &
            "B.Cartao=@CartaoFiltro"


            cmdP.Parameters.Clear()
            With cmdP.Parameters
                .Add("@EMPRESA", SqlDbType.Char).Value = XPData.EMPRESA
                .Add("@CLIENTE", SqlDbType.Int).Value = XPData.CLIENTE
                .Add("@Tipo", SqlDbType.Char).Value = XPData.TIPO
                .Add("@Valor", SqlDbType.Decimal).Value = XPData.VALOR
                .Add("@Operad", SqlDbType.Char).Value = XPData.OPERAD
                .Add("@Cartao", SqlDbType.Char).Value = XPData.CARTAO
                ' A blank or whitespace DATAP is sent as DBNull instead of an empty string.
                .Add("@DataP", SqlDbType.DateTime).Value = If(String.IsNullOrWhiteSpace(XPData.DATAP), CObj(DBNull.Value), XPData.DATAP)
                .Add("@Operacao", SqlDbType.Char).Value = XPData.Operacao
                .Add("@IdCaixa", SqlDbType.Int).Value = XPData.IDCAIXA
                .Add("@Descricao", SqlDbType.VarChar).Value = XPData.DESCRICAO
                .Add("@DescricaoPagto", SqlDbType.VarChar).Value = XPData.DescricaoPagto
                .Add("@DescricaoCliente", SqlDbType.VarChar).Value = XPData.DescricaoCliente
                .Add("@Baixa", SqlDbType.Char).Value = XPData.BAIXA
                ' The filter is padded the same way RetornaCartao pads its key, so it matches the
                ' stored card value.
                .Add("@CartaoFiltro", SqlDbType.Char).Value = ColocaEspaco(XPData.CARTAO.Trim(), 4)
                'Retorna se o comando foi executado
            End With

            ' ExecuteNonQuery returns the affected row count, and Boolean conversion treats zero
            ' as False and any positive count as True.
            If cmdP.ExecuteNonQuery Then
                Return True
            Else
                Return False
            End If

        Catch Ex As Exception
            Throw New Exception(Ex.Message)
        Finally
            ' Connection State converts to a number where Closed is 0, so the connection is closed
            ' whenever it is in any other state.
            If cmdP.Connection.State Then cmdP.Connection.Close()
        End Try
    End Function

End Class

Public Class Cartao
    Public Property CARTAO As String
    Public Property SITUAC As String
    Public Property SEQUENCIA As Int32
    Public Property CLIENTE As Int32
    Public Property NUMERO As Int32
    Public Property FUNCIONARI As Int32
    Public Property CONTA As String
    Public Property MUDA As String
    Public Property CREDITO As Double
    Public Property MENOR As String
    Public Property COMISSAO As String
    Public Property Item As Double = 0 'Quantidade
    Public Property CONSUMO As Double
    Public Property couvert As Double
    Public Property DESCONTO2 As String
    Public Property DESCONTO1 As String
    Public Property CODLOJA As Int32

    ''' <summary>
    ''' Neither list is filled by RetornaCartao, so both remain Nothing unless set elsewhere.
    ''' </summary>
    Public Property ListaTermin1 As List(Of Termin1)
    Public Property ListaPData As List(Of PData)

    ''' <summary>
    ''' Returns a new Cartao, not this instance. If no row matches, every field keeps its default
    ''' value (Nothing strings and zero numbers), and if several rows match, only the first one read
    ''' is used.
    ''' </summary>
    Public Function RetornaCartao(ByVal NumMesa As Int64) As Cartao
        Dim cmd As New SqlClient.SqlCommand
        Dim mCartao As New Cartao

        Try

            cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()

            cmd.CommandText = "Set DateFormat DMY " & _
            "Select * From Cartao Where Cartao=@Cartao"
            cmd.Parameters.Clear()
            ' NumMesa is turned into text, trimmed and padded to width 4, so table 12 is looked up
            ' in the same padded form used for stored card keys.
            cmd.Parameters.Add("@CARTAO", SqlDbType.Char).Value = ColocaEspaco(NumMesa.ToString.Trim, 4)


            Using dr As SqlDataReader = cmd.ExecuteReader()
                If dr.HasRows = True Then
                    dr.Read()
                    mCartao.CARTAO = dr.Item("Cartao")
                    mCartao.CLIENTE = mCint(dr.Item("Cliente"), 0)
                    mCartao.CODLOJA = mCint(dr.Item("Codloja"), 0)
                    mCartao.COMISSAO = mCstr(dr.Item("Comissao"))
                    mCartao.CONSUMO = mCdec(dr.Item("Consumo"))
                    mCartao.CONTA = mCstr(dr.Item("Conta"))
                    mCartao.couvert = mCdec(dr.Item("Couvert"))
                    mCartao.CREDITO = mCdec(dr.Item("Credito"))
                    mCartao.DESCONTO1 = mCstr(dr.Item("Desconto1"))
                    mCartao.DESCONTO2 = mCstr(dr.Item("Desconto2"))
                    mCartao.FUNCIONARI = mCint(dr.Item("Funcionari"), 0)
                    mCartao.MENOR = mCstr(dr.Item("Menor"))
                    mCartao.MUDA = mCstr(dr.Item("Muda"))
                    mCartao.NUMERO = mCint(dr.Item("Numero"), 0)
                    mCartao.SEQUENCIA = mCint(dr.Item("Sequencia"), 0)
                    mCartao.SITUAC = mCstr(dr.Item("Situac"))
                    mCartao.Item = mCdec(dr.Item("Item"))
                End If
            End Using

            Return mCartao

        Catch ex As Exception
            Dim Mensagem As String = ex.ToString
            ' The full exception text, including the stack trace, is written to the operational
            ' log before the rethrow keeps only the message.
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "RetornaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega", 1, "Exception", " ", "Exception - Catch - " & Mensagem, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New Exception(ex.Message)
        Finally
            If cmd.Connection.State Then cmd.Connection.Close()
        End Try

    End Function
End Class
