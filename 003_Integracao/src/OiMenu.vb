' Reads and updates SQL Server rows for the OiMenu integration and declares the classes that carry
' that data. RetornaListaMesaParaFechamento selects UData rows whose
' EnviarFechamentoMesaParaOiMenu is 'S' and builds Mesa objects with their items.
' RetornaListaTDataParaTransferencia selects TData rows whose TransferidoAPIOiMenu is 'N'.
' AlteraParaMesaFechada and AlteraTDataParaConcluidoTransferenciaOiMenu flip those same flags, so
' a row keeps being returned by the read methods until the matching update runs. Each read runs
' only when Config.UtilizaOiMenuNaMesa is 'S' for the cash date, and each method opens and closes
' its own connections.
Imports System.Data.SqlClient
Public Class OiMenu
Public Class Funcoes
    ''' <summary>
    ''' Builds one Mesa per qualifying UData row and attaches the integration items already linked
    ''' to it. It also works out whether the table still has open lines and appends one dependent
    ''' Mesa for each linked Depende value. Item and dependent queries run while the outer reader is
    ''' still open. Because a plain SqlConnection allows only one open reader at a time, three
    ''' separate connections are used.
    ''' </summary>
    Public Function RetornaListaMesaParaFechamento() As List(Of Integracao.OiMenu.Mesa)
        Dim cmd As New SqlCommand
        Dim cmdW As New SqlCommand
        Dim cmdItem As New SqlCommand
        Try
            ' The UData row's cash register (Caixa) must have a DataCaixa equal to Config.CData.
            ' The card type comes from Cartao, matched on the first four characters of
            ' UData.Cartao.
            cmd.CommandText = "Select A.Cartao,A.IdUData,D.Tipo,D.Sequencia From UData A Inner Join Caixa B On (B.IdCaixa=A.IdCaixa) " & _
                                "Inner Join Config C On (C.CData=B.DataCaixa) Inner Join Cartao D On (D.Cartao=Substring(A.Cartao,1,4)) " & _
                                "Where A.Tipo='M' And IsNull(A.EnviarFechamentoMesaParaOiMenu,'')='S' And IsNull(C.UtilizaOiMenuNaMesa,'')='S'"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()

            ' cmdW and cmdItem get their own connections because the reader on cmd stays open for
            ' the whole loop.
            cmdW.Connection = New SqlConnection(ConexaoTaltatix)
            cmdW.Connection.Open()
            cmdItem.Connection = New SqlConnection(ConexaoTaltatix)
            cmdItem.Connection.Open()

            Dim ListaMesa As New List(Of Integracao.OiMenu.Mesa)
            Using dr As SqlDataReader = cmd.ExecuteReader
                If dr.HasRows Then
                    Do While dr.Read
                        ' Only card types "0", "1" and "2" produce a Mesa. Rows of any other type
                        ' are skipped with no items or dependents.
                        If mCstr(dr("Tipo")) = "0" Or mCstr(dr("Tipo")) = "1" Or mCstr(dr("Tipo")) = "2" Then
                            Dim mesa As New Integracao.OiMenu.Mesa
                            mesa.EnviadoParaFechamento = False
                            mesa.Cartao = mCstr(dr("Cartao"))
                            ' Mid takes the first four characters, so a Cartao of "0012A" gives
                            ' NumeroMesa "0012". A shorter Cartao is kept whole.
                            mesa.NumeroMesa = Mid(mCstr(dr("Cartao")), 1, 4).Trim
                            mesa.IdUData = mCint(dr("IdUData"), 0)
                            mesa.Tipo = mCstr(dr("Tipo"))
                            mesa.SequenciaDoCartao = CInt(mCint(dr("Sequencia"), 0))
                            ' Starts as a full close and is set to False below if any open Termin1
                            ' line remains for this table.
                            mesa.FechamentoTotalDaMesa = True
                            mesa.Dependente=False

                            cmdItem.CommandText = "Select A.IdRData,A.Codigo,A.Nome,A.Quantidade,A.Valor,B.IdLanctoAppIntegracao,B.TransferidoAPIOiMenu From Rdata A Inner Join Termin1 B On (A.IdTermin1=B.IdTermin1) Where A.IdUData=@IdUData"
                            ' cmdItem is reused for two queries per table and for every table.
                            ' Without clearing, a second @IdUData or @Mesa would be added to the
                            ' collection.
                            cmdItem.Parameters.Clear
                            cmdItem.Parameters.Add("@IdUData", SqlDbType.Int).Value=mesa.IdUData
                            Dim ItemsLista As New List(Of Integracao.OiMenu.items)
                            Using drItem As SqlDataReader = cmdItem.ExecuteReader
                                If drItem.HasRows Then
                                    Do While drItem.Read
                                        ' Only lines that have a non-blank IdLanctoAppIntegracao
                                        ' and TransferidoAPIOiMenu 'S' become items. Lines without
                                        ' an integration id are left out of ListaItens.
                                        If mCstr(drItem("IdLanctoAppIntegracao")).Trim.Length > 0 And mCstr(drItem("TransferidoAPIOiMenu")) = "S" Then
                                            Dim Item As New Integracao.OiMenu.items
                                            ' Codigo and IdLanctoAppIntegracao go through CStr
                                            ' rather than mCstr, so a DBNull in Codigo raises
                                            ' InvalidCastException here.
                                            Item.code = CStr(drItem("Codigo"))
                                            Item.id = CStr(drItem("IdLanctoAppIntegracao"))
                                            Item.name = mCstr(drItem("Nome"))
                                            ' CStr formats the Decimal with the current culture,
                                            ' so 2.5 becomes "2,5" under a comma-decimal culture.
                                            Item.quantity = CStr(mCdec(drItem("Quantidade")))
                                            Item.price = CStr(mCdec(drItem("Valor")))

                                            ItemsLista.Add(Item)
                                        End If
                                    Loop
                                End If
                                drItem.Close
                            End Using
                            ' Looks for any Termin1 line on this table number that is not
                            ' cancelled, has positive Quant and whose INDICEAGRU is outside the
                            ' listed codes. Finding even one means the table is not being closed
                            ' in full.
                            cmdItem.CommandText = "Select * From TERMIN1 Where Mesa=@Mesa And IsNull(Cancela,'')<>'C' And Quant>0 And INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR')"
                            cmdItem.Parameters.Clear
                            ' The table number is the first four characters of Cartao, sent as an
                            ' Int. If that prefix is not numeric the query fails and the whole
                            ' call fails with it.
                            cmdItem.Parameters.Add("@Mesa", SqlDbType.Int).Value=mid(mesa.Cartao,1,4)
                            Using drItem As SqlDataReader = cmdItem.ExecuteReader
                                If drItem.HasRows Then
                                    Do While drItem.Read
                                        ' The first row is enough to decide, so the loop exits
                                        ' immediately.
                                        mesa.FechamentoTotalDaMesa = false
                                        Exit Do
                                    Loop
                                End If
                            End Using

                            ' The parent Mesa is added before its dependents, so each dependent
                            ' follows its parent in the returned list.
                            mesa.ListaItens=ItemsLista
                            ListaMesa.Add(mesa)

                            ' Collects the distinct Depende values of the Termin1 lines tied to
                            ' this UData through RData.
                            cmdW.CommandText="Select Distinct Depende From Termin1 Where IdTermin1 In (Select IdTermin1 From RData Where IdUData=@IdUData)"
                            cmdW.Parameters.Clear
                            cmdW.Parameters.Add("@IdUData", SqlDbType.Int).Value = mesa.IdUData
                            Using drW as SqlDataReader = cmdW.ExecuteReader
                                If drW.HasRows Then
                                    Do While drW.Read
                                        ' Only Depende values greater than zero produce a
                                        ' dependent entry. The dependent copies IdUData and Tipo
                                        ' from the parent and uses the Depende value as both
                                        ' Cartao and NumeroMesa. ListaItens stays Nothing,
                                        ' FechamentoTotalDaMesa keeps its default True and
                                        ' SequenciaDoCartao stays 0.
                                        If mCint(drW(0), 0) > 0 Then
                                            Dim MesaW As New Integracao.OiMenu.Mesa
                                            MesaW.EnviadoParaFechamento = False
                                            MesaW.Cartao = mCstr(drW(0))
                                            MesaW.NumeroMesa = mCstr(drW(0))
                                            MesaW.IdUData=mesa.IdUData
                                            MesaW.Tipo=mesa.Tipo
                                            MesaW.Dependente=True
                                            ListaMesa.Add(MesaW)
                                        End If
                                    Loop
                                End If 
                                drW.Close
                            End Using
                        End If
                    Loop
                End If
            End Using

            ' With no matching rows the result is an empty list.
            Return ListaMesa
        Catch ex As Exception
            ' Rethrows with the original stack, and the Finally block still closes all three
            ' connections.
            Throw
        Finally
            If cmd IsNot Nothing AndAlso cmd.Connection IsNot Nothing Then If cmd.Connection.State Then cmd.Connection.Close
            If cmdW IsNot Nothing AndAlso cmdW.Connection IsNot Nothing Then If cmdW.Connection.State Then cmdW.Connection.Close
            If cmdItem IsNot Nothing AndAlso cmdItem.Connection IsNot Nothing Then If cmdItem.Connection.State Then cmdItem.Connection.Close
        End Try
    End Function
    ''' <summary>
    ''' Returns the TData rows still marked 'N' for transfer, each mapped to a TData object with its
    ''' product name.
    ''' </summary>
    Public Function RetornaListaTDataParaTransferencia() As List(Of Integracao.OiMenu.TData)
        Dim cmd As New SqlCommand
        Try
            ' Produto is joined with a Left Join, so a TData row with no matching product still
            ' appears, and its Nome reads as null.
            cmd.CommandText = "Select *,D.Nome from TData A Inner Join Caixa B On (B.IdCaixa=A.IdCaixa) " & _
            "Inner Join Config C On (C.CData=B.DataCaixa) Left Join Produto D on (A.Produto=D.Codigo) Where IsNull(A.TransferidoAPIOiMenu,'')='N' And IsNull(C.UtilizaOiMenuNaMesa,'')='S'"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Dim ListaTData As New List(Of Integracao.OiMenu.TData)
            Using dr As SqlDataReader = cmd.ExecuteReader
                If dr.HasRows Then
                    Do While dr.Read
                        ' Rows with a blank IdLanctoAppIntegracao are not returned. A caller that
                        ' marks only the returned list leaves those rows at 'N'.
                        If mCstr(dr("IdLanctoAppIntegracao")).Trim.Length > 0 Then
                            Dim tdata As New Integracao.OiMenu.TData
                            tdata.CartaoOrigem=mCstr(dr("CartaoOrigem"))
                            tdata.CartaoDestino=mCstr(dr("CartaoDestino"))
                            ' Numeric columns pass through mCint or mCdec before CInt or CDbl,
                            ' while text columns, including Data, pass through mCstr.
                            tdata.CODLOJA = CInt(mCint(dr("Codloja"), 0))
                            tdata.Data = mCstr(dr("Data"))
                            tdata.FUNCIONAR= CInt(mCint(dr("Funcionar"), 0))
                            tdata.IdTdata = mCint(dr("IdTData"), 0)
                            tdata.Produto = CInt(mCint(dr("Produto"), 0))
                            tdata.Descricao = mCstr(dr("Nome"))
                            tdata.quantidade = CDbl(mCdec(dr("Quantidade")))
                            tdata.TransferenciaTotal = mCstr(dr("TransferenciaTotal"))
                            tdata.TransferidoAPIOiMenu = mCstr(dr("TransferidoAPIOiMenu"))
                            tdata.Valor= CDbl(mCdec(dr("Valor")))
                            tdata.IdLanctoAppIntegracao=mCstr(dr("IdLanctoAppIntegracao"))
                            ListaTData.Add(tdata)
                        End If
                    Loop
                End If
            End Using
            Return ListaTData
        Catch ex As Exception
            Throw
        Finally
            cmd.Connection.Close
        End Try
    End Function

    ''' <summary>
    ''' Sets EnviarFechamentoMesaParaOiMenu to 'N' so the table no longer appears in
    ''' RetornaListaMesaParaFechamento. Returns True only when at least one row changed.
    ''' </summary>
    Public Function AlteraParaMesaFechada(IdUdata As Long) As Boolean
        Dim cmd As New SqlCommand
        Try
            cmd.CommandText = "Update UData Set EnviarFechamentoMesaParaOiMenu='N' Where IdUdata=@IdUdata"
            cmd.Parameters.Clear
            cmd.Parameters.Add("@IdUdata", SqlDbType.Int).Value=IdUdata
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open
            ' ExecuteNonQuery returns the number of rows updated, so an IdUdata with no row gives
            ' False.
            If cmd.ExecuteNonQuery>0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        Finally
            cmd.Connection.Close
        End Try
        ' Reached only after an exception is caught. Any failure, including a failed connection,
        ' ends in False rather than an exception.
        Return False
    End Function
    ''' <summary>
    ''' Marks every TData row in the list as transferred with one UPDATE. It returns True when at
    ''' least one row changed, even if fewer rows changed than the list holds.
    ''' </summary>
    Public Function AlteraTDataParaConcluidoTransferenciaOiMenu(XListTData As List(Of Integracao.OiMenu.TData)) As Boolean
        Dim cmd As New SqlCommand
        Try
            ' Ids 5, 12 and 40 build xIds "5,12,40". The ids are Long values, so the text holds
            ' only digits and commas.
            Dim xIds As String=""
            For Each item As Integracao.OiMenu.TData In XListTData
                If xIds.Trim.Length = 0 Then
                    xIds = item.IdTdata.ToString.Trim
                Else
                    xIds+= "," & item.IdTdata.ToString.Trim
                End If
            Next

            ' An empty list leaves xIds empty and produces "In ()", which SQL Server rejects. The
            ' exception is caught and the method returns False.
            cmd.CommandText="Update TData Set TransferidoAPIOiMenu='S' Where IdTdata In (" & xIds & ")"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open
            If cmd.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        Finally
            cmd.Connection.Close
        End Try
        Return False
    End Function
End Class
''' <summary>
''' Response carrying a success flag, a message and a single dataevents entry.
''' </summary>
Public Class transfereItem
    Public Property success As Boolean
    Public Property message As String
    Public data As dataevents
End Class
''' <summary>
''' Response carrying an array of dataevents, with count held as a string.
''' </summary>
Public Class eventos
    Public Property success As Boolean
    Public Property message As String
    Public data As dataevents()
    Public Property count As String
End Class
''' <summary>
''' One event, with its id, date and type as strings and its details in a detailevent.
''' </summary>
Public Class dataevents
    Public Property id As String
    Public Property [date] As String
    Public Property type As String
    Public data As detailevent
End Class
''' <summary>
''' Payload pairing a new_table value with a quantity.
''' </summary>
Public Class NovaMesa
    Public Property new_table As String
    Public Property quantity As Double
End Class
''' <summary>
''' Event details: table, card, waiter, document, split_with and a list of option strings.
''' </summary>
Public Class detailevent
    Public Property table As String
    Public Property card As String
    Public Property waiter As String
    Public Property document As String
    Public Property split_with As String
    Public Property options As List(Of String)
End Class
''' <summary>
''' Response carrying an array of data entries, with count as a string.
''' </summary>
Public Class Pedido
    Public Property success As Boolean
    Public data As data()
    Public Property count As String
End Class
''' <summary>
''' One entry that groups items under an id, a table and a card.
''' </summary>
Public Class data
    Public Property id As String
    Public Property table As String
    Public Property card As String
    Public items As items()
End Class
''' <summary>
''' Item shape used both in received entries and in Mesa.ListaItens. RetornaListaMesaParaFechamento
''' fills only id, code, name, quantity and price and leaves options and notes as Nothing.
''' </summary>
Public Class items
    Public Property id As String
    Public Property code As String
    Public Property name As String
    Public Property quantity As String
    Public Property price As String
    Public options As options()
    Public Property notes As List(Of String)
End Class
Public Class options
    Public Property id As String
    Public Property code As String
    Public Property name As String
    Public Property quantity As String
    Public Property price As String
End Class
''' <summary>
''' Generic response with a success flag and a list of strings.
''' </summary>
Public Class RetornoPadrao
    Public Property success As Boolean
    Public Property data As List(Of String)
End Class
''' <summary>
''' Table to be closed, as built by RetornaListaMesaParaFechamento.
''' </summary>
Public Class Mesa
    Public Property Cartao As String = ""
    Public Property NumeroMesa As String = ""
    Public Property EnviadoParaFechamento As Boolean = False
    Public Property IdUData As Long = 0
    Public Property Tipo As String = ""
    Public Property Dependente As Boolean = False
    ''' <summary>
    ''' Defaults to True and is set to False only for a non-dependent table that still has open
    ''' Termin1 lines.
    ''' </summary>
    Public Property FechamentoTotalDaMesa As Boolean = True
    Public Property SequenciaDoCartao As Integer = 0
    ''' <summary>
    ''' Has no initializer, so it stays Nothing on dependent entries.
    ''' </summary>
    Public Property ListaItens As List(Of Integracao.OiMenu.items)
End Class
''' <summary>
''' Item to add, with quantity and price as Double rather than the strings used in items.
''' </summary>
Public Class AdicionaItem
    Public Property code As string
    Public Property name As String
    Public Property quantity As Double
    Public Property price As Double
End Class
''' <summary>
''' Response to an item addition, carrying the created item in dadosRetornaItem with its id.
''' </summary>
Public Class RetornaAdicionaItem
    Public Property success As Boolean
    Public data As dadosRetornaItem
End Class
Public Class dadosRetornaItem
    Public Property id As String
    Public Property code As String
    Public Property name As String
    Public Property quantity As Double
    Public Property price As Double
End Class
''' <summary>
''' One TData row as read by RetornaListaTDataParaTransferencia. IdTdata is the key that
''' AlteraTDataParaConcluidoTransferenciaOiMenu uses to mark the row.
''' </summary>
Public Class TData
    Public Property IdTdata As Long
    Public Property Data As String
    Public Property CartaoOrigem As String
    Public Property CartaoDestino As String
    Public Property Produto As Integer
    Public Property Descricao As String
    Public Property quantidade As Double
    Public Property Valor As Double
    Public Property FUNCIONAR As Integer
    Public Property CODLOJA As Integer
    Public Property TransferenciaTotal As String
    Public Property TransferidoAPIOiMenu As String
    Public Property IdLanctoAppIntegracao As String
End Class
End Class
