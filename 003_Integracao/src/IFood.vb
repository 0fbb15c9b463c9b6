' Reads and writes rows of the IFood table, matching rows either by the local IdEntrega or by the
' delivery app's own keys: IdDelivery, IdPedidoIFood and Code. InsereIFood adds a row with
' Integrada fixed at 'S'. CancelarIFood and AtualizarIFood change Situacao on existing rows.
' AtualizarIFood also sets the matching Expedida, Finalizada or Cancelada flag, and for a
' cancellation by IdEntrega it cascades to Entrega and Moventra. RetornaIFood loads one row back
' into a new instance. Every write runs its statement with Set DateFormat DMY in the same batch,
' and every failure is rethrown as a plain Exception that keeps only the message.
Imports Integracao.IFoodMerchantAPI
Imports System.Data.SqlClient

''' <summary>
''' Holds one row of the IFood table and also carries the methods that write and read it. Each
''' method opens its own connection from ConexaoTaltatix and closes it before returning. The instance passed
''' in is only read, never changed.
''' </summary>
Public Class IFood
    ''' <summary>
    ''' Stays 0 on an instance returned by RetornaIFood when no row matched or no filter was given,
    ''' so callers can test it to tell found from not found.
    ''' </summary>
    Private _IdIfood As Long = 0
    Private _DataLeitura As Date
    Private _Arquivo As String = ""
    Private _Situacao As String = ""
    Private _DataEfetivacao As Date
    Private _Motivo As String = ""
    Private _PastaLeitura As String = ""
    Private _NumEntrega As Long = 0
    ''' <summary>
    ''' A value above zero makes CancelarIFood and AtualizarIFood match on IdEntrega instead of the
    ''' app keys, and it is what lets a 'C' update in AtualizarIFood cascade to Entrega and
    ''' Moventra.
    ''' </summary>
    Private _IdEntrega As Long = 0
    Private _AppDelivery As String = "" 'Aqui sempre vai ter valor
    ''' <summary>
    ''' AtualizarIFood falls back to this key only when IdEntrega is zero or less; for App 'I' a
    ''' non-blank value here makes RetornaIFood filter on IdPedidoIFood instead.
    ''' </summary>
    Private _IdDelivery As String = ""
    Private _Code As String = ""
    Private _IdPedidoIFood As String = ""
    Private _NomeToken As String = ""
    Private _NomeCliente As String = ""
    ''' <summary>
    ''' InsereIFood stores only the first character of this value.
    ''' </summary>
    Private _TipoLcto As String = ""
    Private _JSon As String = ""
    ''' <summary>
    ''' These four flags are filled by RetornaIFood, but the SQL writes them as literal 'S' values,
    ''' so setting them here stores nothing. The one exception is Expedida: a value of 'S' steers
    ''' AtualizarIFood into its Expedida branch.
    ''' </summary>
    Private _Integrada As String = ""
    Private _Cancelada As String = ""
    Private _Expedida As String = ""
    Private _Finalizada As String = ""

    Public Property IdIfood As Long
        Get
            Return _IdIfood
        End Get
        Set(value As Long)
            _IdIfood = value
        End Set
    End Property
    Public Property DataLeitura As Date
        Get
            Return _DataLeitura
        End Get
        Set(value As Date)
            _DataLeitura = value
        End Set
    End Property
    Public Property Arquivo As String
        Get
            Return _Arquivo
        End Get
        Set(value As String)
            _Arquivo = value
        End Set
    End Property
    Public Property Situacao As String 'Valore para gravar no campo: R=Recebido / P=Pronto /D=Despachado /E=Entregue /C=Cancelado / F=Finalizado / B=Baixar do delivery
        Get
            Return _Situacao
        End Get
        Set(value As String)
            _Situacao = value
        End Set
    End Property
    Public Property DataEfetivacao As Date
        Get
            Return _DataEfetivacao
        End Get
        Set(value As Date)
            _DataEfetivacao = value
        End Set
    End Property
    Public Property Motivo As String
        Get
            Return _Motivo
        End Get
        Set(value As String)
            _Motivo = value
        End Set
    End Property
    Public Property PastaLeitura As String
        Get
            Return _PastaLeitura
        End Get
        Set(value As String)
            _PastaLeitura = value
        End Set
    End Property
    Public Property NumEntrega As Long
        Get
            Return _NumEntrega
        End Get
        Set(value As Long)
            _NumEntrega = value
        End Set
    End Property
    Public Property IdEntrega As Long
        Get
            Return _IdEntrega
        End Get
        Set(value As Long)
            _IdEntrega = value
        End Set
    End Property
    Public Property AppDelivery As String
        Get
            Return _AppDelivery
        End Get
        Set(value As String)
            _AppDelivery = value
        End Set
    End Property
    Public Property IdDelivery As String
        Get
            Return _IdDelivery
        End Get
        Set(value As String)
            _IdDelivery = value
        End Set
    End Property
    ''' <summary>
    ''' Only CancelarIFood and RetornaIFood match on Code; AtualizarIFood binds no Code parameter.
    ''' </summary>
    Public Property Code As String
        Get
            Return _Code
        End Get
        Set(value As String)
            _Code = value
        End Set
    End Property
    Public Property IdPedidoIFood As String
        Get
            Return _IdPedidoIFood
        End Get
        Set(value As String)
            _IdPedidoIFood = value
        End Set
    End Property
    Public Property NomeToken As String
        Get
            Return _NomeToken
        End Get
        Set(value As String)
            _NomeToken = value
        End Set
    End Property
    Public Property NomeCliente As String
        Get
            Return _NomeCliente
        End Get
        Set(value As String)
            _NomeCliente = value
        End Set
    End Property
    Public Property TipoLcto As String
        Get
            Return _TipoLcto
        End Get
        Set(value As String)
            _TipoLcto = value
        End Set
    End Property
    Public Property JSon As String
        Get
            Return _JSon
        End Get
        Set(value As String)
            _JSon = value
        End Set
    End Property
    Public Property Integrada As String
        Get
            Return _Integrada
        End Get
        Set(value As String)
            _Integrada = value
        End Set
    End Property
    Public Property Cancelada As String
        Get
            Return _Cancelada
        End Get
        Set(value As String)
            _Cancelada = value
        End Set
    End Property
    Public Property Expedida As String
        Get
            Return _Expedida
        End Get
        Set(value As String)
            _Expedida = value
        End Set
    End Property
    Public Property Finalizada As String
        Get
            Return _Finalizada
        End Get
        Set(value As String)
            _Finalizada = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts one row built from XIFood and returns True when the database reports at least one
    ''' affected row. The original exception type and stack trace do not reach the caller.
    ''' </summary>
    Public Function InsereIFood(XIFood As IFood) As Boolean
        Dim mCmd As New SqlClient.SqlCommand
        Try
            ' The App column is filled from the @AppDelivery parameter, and Integrada always
            ' receives the literal 'S' rather than the property value.
            mCmd.CommandText = "Set DateFormat DMY Insert Into IFood(DataLeitura,Arquivo,Situacao,DataEfetivacao,Motivo,PastaLeitura,NumEntrega,IdEntrega,App,IdDelivery,IdPedidoIFood,code,NomeToken,TipoLcto,JSon,Integrada) Values (@DataLeitura,@Arquivo,@Situacao,@DataEfetivacao,@Motivo,@PastaLeitura,@NumEntrega,@IdEntrega,@AppDelivery,@IdDelivery,@IdPedidoIFood,@Code,@NomeToken,@TipoLcto,@JSon,'S')"
            mCmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            mCmd.Connection.Open()

            With mCmd.Parameters
                .Clear()
                .Add("@DataLeitura", SqlDbType.DateTime).Value = XIFood.DataEfetivacao
                .Add("@Arquivo", SqlDbType.NVarChar).Value = XIFood.Arquivo
                .Add("@Situacao", SqlDbType.NVarChar).Value = XIFood.Situacao
                .Add("@DataEfetivacao", SqlDbType.DateTime).Value = XIFood.DataEfetivacao
                .Add("@Motivo", SqlDbType.NVarChar).Value = XIFood.Motivo
                .Add("@PastaLeitura", SqlDbType.NVarChar).Value = XIFood.PastaLeitura
                .Add("@NumEntrega", SqlDbType.BigInt).Value = XIFood.NumEntrega
                .Add("@IdEntrega", SqlDbType.BigInt).Value = XIFood.IdEntrega
                .Add("@AppDelivery", SqlDbType.Char).Value = XIFood.AppDelivery
                .Add("@IdDelivery", SqlDbType.VarChar).Value = XIFood.IdDelivery
                .Add("@IdPedidoIFood", SqlDbType.VarChar).Value = XIFood.IdPedidoIFood 'Adcionado 18/02/2023
                .Add("@Code", SqlDbType.VarChar).Value = XIFood.Code
                .Add("@NomeToken", SqlDbType.VarChar).Value = XIFood.NomeToken
                ' mCstr converts TipoLcto, then Mid keeps its first character, so 'Venda' is
                ' stored as 'V' and an empty value stays empty.
                .Add("@TipoLcto", SqlDbType.Char).Value = Mid(mCstr(XIFood.TipoLcto), 1, 1)
                .Add("@JSon", SqlDbType.Text).Value = XIFood.JSon
            End With
            If mCmd.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            mCmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sets Situacao, DataEfetivacao and Motivo on the matching rows and returns True if any row
    ''' changed. The key is picked in order. IdEntrega &gt; 0 matches on IdEntrega, adding App only
    ''' when AppDelivery is not blank. Otherwise a non-blank Code matches on Code and App. For
    ''' example, IdEntrega 0, Code 'ABC' and AppDelivery 'I' update the rows with Code 'ABC' and App
    ''' 'I'.
    ''' </summary>
    Public Function CancelarIFood(XIFood As IFood) As Boolean
        Dim MsgErro As String
        Dim mCmd As New SqlClient.SqlCommand
        Try
            If XIFood.IdEntrega > 0 Then
                If mCstr(XIFood.AppDelivery).Trim.Length > 0 Then
                    mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,DataEfetivacao=@DataEfetivacao,Motivo=@Motivo Where IdEntrega=@IdEntrega And App=@App"
                Else
                    mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,DataEfetivacao=@DataEfetivacao,Motivo=@Motivo Where IdEntrega=@IdEntrega"
                End If
            ElseIf XIFood.Code.Trim.Length > 0 Then
                mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,DataEfetivacao=@DataEfetivacao,Motivo=@Motivo Where Code=@Code And App=@App"
            End If
            mCmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            mCmd.Connection.Open()

            ' All six parameters are bound whichever statement text was chosen; the ones the text
            ' does not reference are ignored by SQL Server.
            With mCmd.Parameters
                .Clear()
                .Add("@Situacao", SqlDbType.NVarChar).Value = XIFood.Situacao
                .Add("@DataEfetivacao", SqlDbType.DateTime).Value = XIFood.DataEfetivacao
                .Add("@Motivo", SqlDbType.NVarChar).Value = XIFood.Motivo
                .Add("@IdEntrega", SqlDbType.BigInt).Value = XIFood.IdEntrega
                .Add("@App", SqlDbType.Char).Value = XIFood.AppDelivery
                .Add("@Code", SqlDbType.Char).Value = XIFood.Code
            End With

            If mCmd.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Unlike the other methods, this one passes the full exception text, with stack trace,
            ' to InsereLogOperacional before rethrowing.
            MsgErro = ex.ToString
            InsereLogOperacional(Operador, "Integração", "Integração", "CancelarIFood", 1, "Exception", " ", "Exception - Catch - " & MsgErro, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New Exception(ex.Message)
        Finally
            mCmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Moves matching rows to XIFood.Situacao and returns True if any row changed. Situacao 'E' (or
    ''' Expedida 'S'), 'F' and 'C' also set Expedida, Finalizada or Cancelada to 'S'. Rows are found
    ''' by IdEntrega and App when IdEntrega &gt; 0, otherwise by IdDelivery and App when IdDelivery
    ''' is not blank.
    ''' </summary>
    Public Function AtualizarIFood(XIFood As IFood) As Boolean
        Dim mCmd As New SqlClient.SqlCommand
        Try
            mCmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            mCmd.Connection.Open()
            ' The tests run in order and the Expedida test comes first, so Situacao 'F' with
            ' Expedida 'S' sets Expedida and leaves Finalizada untouched.
            If XIFood.IdEntrega > 0 Then 'fila entrega Facil
                If XIFood.Situacao = "E" Or XIFood.Expedida = "S" Then
                    mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Expedida='S' Where IdEntrega=@IdEntrega And App=@App"
                ElseIf XIFood.Situacao = "F" Then
                    mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Finalizada='S' Where IdEntrega=@IdEntrega And App=@App"
                ElseIf XIFood.Situacao = "C" Then
                    mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Cancelada='S' Where IdEntrega=@IdEntrega And App=@App"
                Else
                    mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao Where IdEntrega=@IdEntrega And App=@App"
                End If
            ElseIf XIFood.IdDelivery.Trim.Length > 0 Then 'Fila Iglu
                '18/02/2023 IFood tem idDelivery e o IdpedidoIFood Igual. Inicio
                If XIFood.AppDelivery = "I" Then
                    If XIFood.IdDelivery.Length > 0 Then
                        If XIFood.Situacao = "E" Or XIFood.Expedida = "S" Then
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Expedida='S' Where IdDelivery=@IdDelivery And App=@App"
                        ElseIf XIFood.Situacao = "F" Then
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Finalizada='S' Where IdDelivery=@IdDelivery And App=@App"
                        ElseIf XIFood.Situacao = "C" Then
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Cancelada='S' Where IdDelivery=@IdDelivery And App=@App"
                        Else
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao Where IdDelivery=@IdDelivery And App=@App"
                        End If
                    Else
                        If XIFood.Situacao = "E" Or XIFood.Expedida = "S" Then
                            ' The CASE keeps a row already at 'R' at 'R' while still setting the
                            ' flag; for example, sending 'E' to such a row leaves Situacao 'R' and
                            ' sets Expedida to 'S'.
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=Case When IsNull(Situacao,'')='R' Then 'R' Else @Situacao End,Expedida='S' Where IdPedidoIFood=@IdPedidoIFood And App=@App"
                        ElseIf XIFood.Situacao = "F" Then
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=Case When IsNull(Situacao,'')='R' Then 'R' Else @Situacao End,Finalizada='S' Where IdPedidoIFood=@IdPedidoIFood And App=@App"
                        ElseIf XIFood.Situacao = "C" Then
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=Case When IsNull(Situacao,'')='R' Then 'R' Else @Situacao End,Cancelada='S' Where IdPedidoIFood=@IdPedidoIFood And App=@App"
                        Else
                            mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=Case When IsNull(Situacao,'')='R' Then 'R' Else @Situacao End Where IdPedidoIFood=@IdPedidoIFood And App=@App"
                        End If
                    End If
                Else
                    ' Apps other than 'I' run the same four statements as the 'I' path that
                    ' matches on IdDelivery.
                    If XIFood.Situacao = "E" Or XIFood.Expedida = "S" Then
                        mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Expedida='S' Where IdDelivery=@IdDelivery And App=@App"
                    ElseIf XIFood.Situacao = "F" Then
                        mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Finalizada='S' Where IdDelivery=@IdDelivery And App=@App"
                    ElseIf XIFood.Situacao = "C" Then
                        mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao,Cancelada='S' Where IdDelivery=@IdDelivery And App=@App"
                    Else
                        mCmd.CommandText = "Set DateFormat DMY Update IFood Set Situacao=@Situacao Where IdDelivery=@IdDelivery And App=@App"
                    End If
                End If
                '18/02/2023 IFood tem idDelivery e o IdpedidoIFood Igual. FIM
            End If

            ' A new SqlCommand starts with an empty CommandText. If neither IdEntrega > 0 nor a
            ' non-blank IdDelivery was supplied, no statement was chosen, nothing runs and False
            ' is returned.
            If mCmd.CommandText.Length > 0 Then
                mCmd.Parameters.Clear()
                With mCmd.Parameters
                    .Add("@Situacao", SqlDbType.VarChar).Value = mCstr(XIFood.Situacao)
                    .Add("@IdEntrega", SqlDbType.BigInt).Value = mCint(XIFood.IdEntrega, 0)
                    .Add("@IdDelivery", SqlDbType.VarChar).Value = mCstr(XIFood.IdDelivery)
                    .Add("@App", SqlDbType.Char).Value = mCstr(XIFood.AppDelivery)
                    .Add("@IdPedidoIFood", SqlDbType.VarChar).Value = mCstr(XIFood.IdPedidoIFood) 'Adcionado 18/02/2023
                End With

                If mCmd.ExecuteNonQuery > 0 Then
                    ' Only a cancellation found through IdEntrega cascades. The Entrega row gets
                    ' Baixa 'C' and the Moventra rows with that Id_Entrega get Cancela 'C'. The
                    ' <>'C' guards make a repeated cancel touch nothing, and the counts from these
                    ' two updates do not change the True returned.
                    If mCstr(XIFood.Situacao) = "C" And mCint(XIFood.IdEntrega, 0) > 0 Then
                        ' The three updates run as separate statements on one connection with no
                        ' transaction, so an exception here arrives after the IFood row has
                        ' already changed.
                        mCmd.CommandText = "Update Entrega Set Baixa='C' Where IdEntrega=@IdEntrega And Baixa<>'C'"
                        mCmd.Parameters.Clear()
                        mCmd.Parameters.Add("@IdEntrega", SqlDbType.BigInt).Value = mCint(XIFood.IdEntrega, 0)
                        mCmd.ExecuteNonQuery()

                        mCmd.CommandText = "Update Moventra Set Cancela='C' Where Id_Entrega=@IdEntrega And Cancela<>'C'"
                        mCmd.Parameters.Clear()
                        mCmd.Parameters.Add("@IdEntrega", SqlDbType.BigInt).Value = mCint(XIFood.IdEntrega, 0)
                        mCmd.ExecuteNonQuery()
                    End If

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If Not mCmd.Connection.State = ConnectionState.Closed Then mCmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds a filtered SELECT and copies the first matching row into a new IFood. With no match,
    ''' or when Arquivo, XIdDelivery and XCode are all blank, it returns an instance that still
    ''' holds the field defaults, including IdIfood 0.
    ''' </summary>
    Public Function RetornaIFood(Arquivo As String, Optional XIdDelivery As String = "", Optional AppDelivery As String = "", Optional XIdPedidoIFood As String = "", Optional XCode As String = "") As IFood
        Dim mIFood As New IFood
        Dim mCmd As New SqlClient.SqlCommand
        Try
            ' XIdPedidoIFood or AppDelivery on its own does not start a query; one of these three
            ' values must be non-blank.
            If Arquivo.Trim.Length > 0 Or XIdDelivery.Trim.Length > 0 Or XCode.Trim.Length > 0 Then
                ' Where 1=1 lets each optional filter be appended with a leading And, whatever
                ' combination is present.
                mCmd.CommandText = "Select * From IFood Where 1=1"
                If Arquivo.Trim.Length > 0 Then
                    mCmd.CommandText = mCmd.CommandText & " And Arquivo=@Arquivo"
                End If
                If XIdDelivery.Trim.Length > 0 Then 'Pode conter app=I e ter IdDelivery.
                    ' For App 'I', a non-blank XIdDelivery only switches the filter column, and
                    ' the value bound is XIdPedidoIFood. For example, RetornaIFood("", "X1", "I",
                    ' "X1") queries IdPedidoIFood 'X1' and App 'I'; leaving XIdPedidoIFood at its
                    ' default compares against that default instead.
                    If AppDelivery = "I" Then
                        mCmd.CommandText = mCmd.CommandText & " And IdPedidoIFood=@IdPedidoIFood"
                    Else
                        mCmd.CommandText = mCmd.CommandText & " And IdDelivery=@IdDelivery"
                    End If
                End If
                If XCode.Trim.Length > 0 Then
                    mCmd.CommandText = mCmd.CommandText & " And Code=@Code"
                End If
                ' The App filter is added whenever AppDelivery is not blank, independently of the
                ' other filters.
                If AppDelivery.Trim.Length > 0 Then
                    mCmd.CommandText = mCmd.CommandText & " And App=@AppDelivery"
                End If
                mCmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
                mCmd.Connection.Open()

                ' All five parameters are bound every time; the ones the built text does not
                ' reference are ignored.
                With mCmd.Parameters
                    .Clear()
                    .Add("@Arquivo", SqlDbType.VarChar).Value = Arquivo
                    .Add("@IdDelivery", SqlDbType.VarChar).Value = XIdDelivery
                    .Add("@AppDelivery", SqlDbType.VarChar).Value = AppDelivery
                    .Add("@IdPedidoIFood", SqlDbType.VarChar).Value = XIdPedidoIFood
                    .Add("@Code", SqlDbType.VarChar).Value = XCode
                End With
                Using Registro As SqlDataReader = mCmd.ExecuteReader
                    ' Only the first row is read, and since the query has no ORDER BY, which row
                    ' comes first when several match is left to SQL Server.
                    If Registro.HasRows Then
                        Registro.Read()
                        mIFood.IdIfood = mCint(Registro.Item("IdIFood"), 0)
                        ' Columns are looked up by name, so a renamed column fails here at run
                        ' time. NomeCliente and TipoLcto are not loaded and keep their empty
                        ' defaults.
                        mIFood.AppDelivery = mCstr(Registro.Item("App"))
                        mIFood.DataLeitura = CDate(mCdate(Registro.Item("DataLeitura")))
                        mIFood.Arquivo = mCstr(Registro.Item("Arquivo"))
                        mIFood.Situacao = mCstr(Registro.Item("Situacao"))
                        mIFood.DataEfetivacao = CDate(mCdate(Registro.Item("DataEfetivacao")))
                        mIFood.Motivo = mCstr(Registro.Item("Motivo"))
                        mIFood.PastaLeitura = mCstr(Registro.Item("PastaLeitura"))
                        mIFood.NumEntrega = mCint(Registro.Item("NumEntrega"), 0)
                        mIFood.IdEntrega = mCint(Registro.Item("IdEntrega"), 0)
                        mIFood.IdDelivery = mCstr(Registro.Item("IdDelivery"))
                        mIFood.IdPedidoIFood = mCstr(Registro.Item("IdPedidoIFood"))
                        mIFood.NomeToken = mCstr(Registro.Item("NomeToken"))
                        mIFood.Code = mCstr(Registro.Item("Code"))
                        mIFood.JSon = mCstr(Registro.Item("JSon"))
                        mIFood.Integrada = mCstr(Registro.Item("Integrada"))
                        mIFood.Expedida = mCstr(Registro.Item("Expedida"))
                        mIFood.Finalizada = mCstr(Registro.Item("Finalizada"))
                        mIFood.Cancelada = mCstr(Registro.Item("Cancelada"))
                        Registro.Close()
                    End If
                End Using
            End If
            Return mIFood
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Connection stays Nothing when the query was skipped, which is why this check comes
            ' before the state check.
            If mCmd.Connection IsNot Nothing Then
                If Not mCmd.Connection.State = ConnectionState.Closed Then mCmd.Connection.Close()
            End If

        End Try
    End Function
End Class
