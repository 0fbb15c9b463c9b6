' Reads and prepares fiscal document records in SQL Server for a delivery. One method tells which
' fiscal device this machine uses, and two parallel methods create or re-queue the SAT or NFCe row
' for a delivery id. Each method opens its own connection from Module1.ConexaoTaltatix, closes it
' in Finally, and reuses one SqlCommand whose text and parameters are replaced between steps. A
' new row is written with status 'X', an uncancelled row at 'N' is set back to 'X', and an
' uncancelled row with a key is set to 'S'. Errors reach callers as a plain Exception carrying
' only the original message.
Imports System.Data.SqlClient

Public Class CupomFiscal


    ''' <summary>
    ''' Picks the fiscal device from this machine's Empresa row. A Marca starting with SAT, in any
    ''' case, wins over the NFCe flag, so Marca 'sat 2' with NFCe 'S' gives "SAT". NFCe 'S' alone
    ''' gives "NFCe", and anything else gives "". When no Empresa row matches, nothing is assigned
    ''' and the caller receives Nothing rather than an empty string.
    ''' </summary>
    Public Function RetornaTipoEquipamentoFiscal() As String
        Dim cmd As New SqlCommand

        Try
            cmd.CommandText = "Select Top 1 Marca,NFCe From Empresa Where NroMaquina=@NroMaquina"
            cmd.Parameters.Clear()
            ' A blank machine number falls back to machine "1".
            cmd.Parameters.Add("@NroMaquina", SqlDbType.VarChar).Value = IIf(VMaquina.Trim.Length > 0, VMaquina, "1")
            cmd.Connection = New SqlConnection(Module1.ConexaoTaltatix)
            cmd.Connection.Open()

            Using dr = cmd.ExecuteReader
                If dr.HasRows Then

                    dr.Read()

                    If Mid(dr("Marca").trim, 1, 3).ToUpper = "SAT" Then
                        RetornaTipoEquipamentoFiscal = "SAT"
                        Exit Function
                    End If

                    If dr("NFCe").trim = "S" Then
                        RetornaTipoEquipamentoFiscal = "NFCe"
                        Exit Function
                    End If

                    RetornaTipoEquipamentoFiscal = ""
                    Exit Function
                End If
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try

    End Function
    ''' <summary>
    ''' Makes sure a delivery has a SAT row queued for sending and reports through SatJaEnviado when
    ''' a key already exists. The flag is only ever set to True, so the caller must pass it in as
    ''' False.
    ''' </summary>
    Public Function GerarRegistroSat(IdEntrega As Integer, ByRef SatJaEnviado As Boolean) As Integer
        Dim cmd As New SqlCommand

        Try
            ' Any positive IdUdata is itself in the subquery, so only rows whose IdUdata is null
            ' or zero match, and only the first of them is read.
            cmd.CommandText = "SELECT STATUSENVIO,STATUSCANCELAMENTO,CHAVE FROM SAT WHERE IDENTREGA=@IdEntrega And (IsNull(IdUdata,0)=0 Or IsNull(IdUdata,0) Not In (Select IdUdata From Sat Where IsNull(IdUdata,0)>0))"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
            cmd.Connection = New SqlConnection(Module1.ConexaoTaltatix)
            cmd.Connection.Open()

            Using dr = cmd.ExecuteReader
                If Not dr.HasRows Then
                    ' The reader must be closed before the same connection can run another
                    ' command.
                    dr.Close()
                    ' Inserts one row per Config row, taking the store code from Config and
                    ' queuing it with status 'X'.
                    cmd.CommandText = "INSERT INTO SAT(nromaquina,codloja,identrega,statusenvio) Select @nromaquina,CodLoja,@IdEntrega,'X' From Config"
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@nromaquina", SqlDbType.Char).Value = VMaquina
                    cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                    cmd.ExecuteNonQuery()

                Else
                    dr.Read()

                    ' An uncancelled row at 'N' is queued again with its error code and
                    ' information cleared. The update touches every SAT row of the delivery, not
                    ' only the one read.
                    If mCstr(dr("StatusEnvio")) = "N" And mCstr(dr("StatusCancelamento")).Trim = "" Then
                        dr.Close()
                        cmd.CommandText = "UPDATE SAT SET CODERRO=0,INFORMACOES='',STATUSENVIO='X' WHERE IDENTREGA=@IdEntrega"
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                        cmd.ExecuteNonQuery()
                    Else

                        If mCstr(dr("Chave")).Trim.Length > 0 And mCstr(dr("StatusCancelamento")).Trim = "" Then 'SE EXISTIR A CHAVE E NÃO ESTIVER CANCELADO NÃO ENVIA NOVAMENTE PARA GERAR O SAT
                            dr.Close()
                            ' Cancelled rows, and rows without a key whose status is not 'N', fall
                            ' through both branches unchanged.
                            cmd.CommandText = "UPDATE SAT SET STATUSENVIO='S',IMPRESSO='X' WHERE IdEntrega=@IdEntrega"
                            cmd.Parameters.Clear()
                            cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                            cmd.ExecuteNonQuery()
                            SatJaEnviado = True
                        End If

                    End If

                End If

            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GerarRegistroSat but on the NFCe table. Here the re-queue step clears
    ''' INFORMACOES and leaves CODERRO as stored.
    ''' </summary>
    Public Function GerarRegistroNFCe(IdEntrega As Integer, ByRef NFCeJaEnviado As Boolean) As Integer
        Dim cmd As New SqlCommand

        Try
            cmd.CommandText = "SELECT STATUSENVIO,STATUSCANCELAMENTO,CHAVE FROM NFCe WHERE IDENTREGA=@IdEntrega And (IsNull(IdUdata,0)=0 Or IsNull(IdUdata,0) Not In (Select IdUdata From NFCe Where IsNull(IdUdata,0)>0))"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
            cmd.Connection = New SqlConnection(Module1.ConexaoTaltatix)
            cmd.Connection.Open()

            Using dr = cmd.ExecuteReader
                If Not dr.HasRows Then
                    dr.Close()
                    cmd.CommandText = "INSERT INTO NFCe(nromaquina,codloja,identrega,statusenvio) Select @nromaquina,CodLoja,@IdEntrega,'X' From Config"
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@nromaquina", SqlDbType.Char).Value = VMaquina
                    cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                    cmd.ExecuteNonQuery()

                Else

                    dr.Read()

                    If mCstr(dr("StatusEnvio")) = "N" And mCstr(dr("StatusCancelamento")).Trim = "" Then
                        dr.Close()
                        cmd.CommandText = "UPDATE NFCe SET INFORMACOES='',STATUSENVIO='X' WHERE IDENTREGA=@IdEntrega"
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                        cmd.ExecuteNonQuery()
                    ElseIf mCstr(dr("Chave")).Trim.Length > 0 And mCstr(dr("StatusCancelamento")).Trim = "" Then 'SE EXISTIR A CHAVE E NÃO ESTIVER CANCELADO NÃO ENVIA NOVAMENTE PARA GERAR O SAT
                        dr.Close()
                        cmd.CommandText = "UPDATE NFCe SET STATUSENVIO='S',IMPRESSO='X' WHERE IdEntrega=@IdEntrega"
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                        cmd.ExecuteNonQuery()
                        NFCeJaEnviado = True
                    End If

                End If

            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Function


End Class
