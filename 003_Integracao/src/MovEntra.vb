' Writes records of the Moventra table to SQL Server, reads them back, and copies them and
' print-flag resets to a MySQL database through the API variants. Every method takes an optional
' command. With no command, or one whose connection is not open, the method opens its own
' connection (and, for writes, its own transaction), commits or rolls back itself, and closes the
' connection in Finally. With an open command, it runs on the caller's connection and leaves
' commit, rollback and closing to the caller. InsereMoventra fills IdMoventra from the new
' identity and InsereMoventraAPI writes that same IdMoventra, so the SQL Server insert has to come
' first. The update, delete and list methods all select rows by id_entrega, and errors come back
' as a plain Exception carrying only the original message.
Imports System.Data.SqlClient

Public Class MovEntra
    ''' <summary>
    ''' Zero on a new object. InsereMoventra sets it to the identity SQL Server returns,
    ''' InsereMoventraAPI writes it as the MySQL row's key, and RetornaListaMoventra reads it back
    ''' from the table.
    ''' </summary>
    Public Property IdMoventra As Long = 0
    Public Property EMPRESA As String = ""
    Public Property DATAC As Date
    Public Property CLIENTE As Long = 0
    Public Property NUMERO As Long = 0
    Public Property PRODUTO As Long = 0
    Public Property Barras As String = ""
    Public Property VALOR As Double = 0
    Public Property QUANT As Double = 0
    Public Property TIPO As String = ""
    Public Property OBS As String = ""
    Public Property CANCELA As String = ""
    Public Property NOMEPROD As String = ""
    Public Property Comissao As String = ""
    Public Property COZA As String = ""
    Public Property COZB As String = ""
    Public Property COZC As String = ""
    Public Property IMPRA As String = ""
    Public Property IMPRB As String = ""
    Public Property IMPRC As String = ""
    Public Property INDICEAGRU As String = ""
    Public Property PROCESSADO As String = ""
    Public Property IMPRESSO As String = ""
    Public Property MAIOR As String = ""
    Public Property VALORREAL As Double = 0
    Public Property FISCAL As String = ""
    Public Property DEPART As String = ""
    Public Property HORA As String = ""
    Public Property NomeVended As String = ""
    Public Property GRUPO As String = ""
    Public Property MAQUINO As String = ""
    Public Property HORAI As String = ""
    Public Property HORAF As String = ""
    Public Property WINVIDEO As String = ""
    Public Property VALOBS As Double = 0
    Public Property CODLOJA As Integer = 0
    Public Property IMPRESSE As String = ""
    Public Property IMPRESSI As String = ""
    Public Property FUNCIONAR As String = ""
    Public Property FUNCIONAP As String = ""
    Public Property DESCRITIVO As String = ""
    Public Property TENTARIMPRIMIRPEDIDE As String = ""
    Public Property TENTARIMPRIMIRPEDIDO As String = ""
    Public Property DATAIMPRESSO As Date
    Public Property DATAIMPRESSE As Date
    Public Property NUMIMPRESSO As String = ""
    Public Property NUMIMPRESSE As String = ""
    Public Property NOMEIMPRESSO As String = ""
    Public Property NOMEIMPRESSE As String = ""
    Public Property CAMINHOIMPRESSO As String = ""
    Public Property CAMINHOIMPRESSE As String = ""
    Public Property FuncAssumiuProducao As Integer = 0
    ''' <summary>
    ''' This is the key the print-flag reset, delete and list methods filter on. InsereMoventra
    ''' stores it as a BigInt.
    ''' </summary>
    Public Property id_entrega As Long = 0
    Public Property idvinculo As Integer = 0
    Public Property DIASLOCACAO As Integer = 0
    Public Property CODOBS As String = ""
    Public Property FIDELIZADO As Double = 0
    Public Property impresseWinVideo As String = ""
    ''' <summary>
    ''' Has no initializer, so it starts as Nothing while the other string properties start as empty
    ''' strings.
    ''' </summary>
    Public Property impressoWinVideo As String
    ''' <summary>
    ''' Defaults to "I". Both inserts write it as the object holds it, and RetornaListaMoventra
    ''' replaces it with the stored value.
    ''' </summary>
    Public Property Aplicacao As String = "I"
    Public Property COMBO As String = ""
    Public Property IDCOMBO As Integer = 0
    Public Property CobrarItem As Boolean = True
    Public Property InserirListaObsLancada As Boolean = False
    ''' <summary>
    ''' Holds the notes InsereMoventra writes right after the item row. A new object starts with an
    ''' empty list, and RetornaListaMoventra leaves it empty.
    ''' </summary>
    Public Property ListaObsLancada As New List(Of ObsLancada)
    ''' <summary>
    ''' Inserts XMoventra into Moventra and then its notes, storing the new identity in
    ''' XMoventra.IdMoventra. The Boolean result is True for a positive identity and False
    ''' otherwise.
    ''' </summary>
    Public Function InsereMoventra(ByVal XMoventra As MovEntra, Optional cmd As SqlCommand = Nothing) As Boolean
        ' _cmd means this call must supply its own connection. _tcmd means it also owns the
        ' transaction, and only then does it commit, roll back or close the connection.
        Dim _tcmd As Boolean = False
        Dim _cmd As Boolean = False
        Dim IdRes As Integer

        Try
            ' A command whose connection is not open gets a fresh connection here in place of the
            ' one it had. An open one is used as is, together with whatever transaction the caller
            ' set on it.
            If cmd Is Nothing Then
                cmd = New SqlCommand
                _cmd = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    _cmd = True
                End If
            End If
            If _cmd Then
                ' The new transaction is assigned to the command because SqlCommand refuses to run
                ' on a connection that has a pending local transaction unless the command carries
                ' it.
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction
                _tcmd = True
            End If
            ' Set DateFormat DMY runs in the same batch, so any date text the server parses there
            ' is read as day-month-year. Select Scope_Identity() returns the identity this insert
            ' created, which ExecuteScalar picks up.
            cmd.CommandText = "Set DateFormat DMY " &
                              "Insert Into Moventra(EMPRESA,DATAC,CLIENTE,NUMERO,PRODUTO,VALOR,QUANT,TIPO,OBS,NOMEPROD,COZA,COZB,COZC," &
                                                   "IMPRA,IMPRB,IMPRC,INDICEAGRU,PROCESSADO,IMPRESSO,MAIOR,VALORREAL,FISCAL,DEPART," &
                                                   "HORA,NomeVended,GRUPO,MAQUINO,HORAI,HORAF,VALOBS,CODLOJA,IMPRESSE,IMPRESSI,FUNCIONAR," &
                                                   "id_entrega,FIDELIZADO,Aplicacao,IdVinculo) " &
                              "VALUES (@EMPRESA,@DATAC,@CLIENTE,@NUMERO,@PRODUTO,@VALOR,@QUANT,@TIPO,@OBS,@NOMEPROD,@COZA,@COZB,@COZC," &
                              "@IMPRA,@IMPRB,@IMPRC,@INDICEAGRU,@PROCESSADO,@IMPRESSO,@MAIOR,@VALORREAL,@FISCAL,@DEPART," &
                              "@HORA,@NomeVended,@GRUPO,@MAQUINO,@HORAI,@HORAF,@VALOBS,@CODLOJA,@IMPRESSE,@IMPRESSI,@FUNCIONAR," &
                              "@id_entrega,@FIDELIZADO,@Aplicacao,@IdVinculo); " &
                              "Select Scope_Identity()"
            ' Clearing matters when a caller reuses one command for several calls. Otherwise the
            ' previous call's parameters would still be attached and collide with the ones added
            ' below.
            cmd.Parameters.Clear()
            With cmd.Parameters
                .Add("@EMPRESA", SqlDbType.Char).Value = XMoventra.EMPRESA
                .Add("@CLIENTE", SqlDbType.Int).Value = XMoventra.CLIENTE
                .Add("@DATAC", SqlDbType.DateTime).Value = mCdate(XMoventra.DATAC)
                .Add("@NUMERO", SqlDbType.Int).Value = XMoventra.NUMERO
                .Add("@PRODUTO", SqlDbType.Int).Value = XMoventra.PRODUTO
                .Add("@VALOR", SqlDbType.Decimal).Value = XMoventra.VALOR
                .Add("@QUANT", SqlDbType.Decimal).Value = XMoventra.QUANT
                .Add("@TIPO", SqlDbType.NVarChar).Value = XMoventra.TIPO
                ' The note is trimmed and then cut to its first 1200 characters. For example, a
                ' 1500-character note keeps characters 1 to 1200.
                .Add("@OBS", SqlDbType.NVarChar).Value = Mid(mCstr(XMoventra.OBS).Trim, 1, 1200)
                ' The name is trimmed, cut to 100 characters and trimmed again. The second trim
                ' drops a space that lands at the end after the cut, e.g. when character 100 is a
                ' space.
                .Add("@NOMEPROD", SqlDbType.NVarChar).Value = Mid(mCstr(XMoventra.NOMEPROD).Trim, 1, 100).Trim
                ' When VCodLoja equals 2188, all three COZ columns are written as "N" whatever the
                ' object holds. Otherwise the object's values go in.
                .Add("@COZA", SqlDbType.Char).Value = IIf(VCodLoja = 2188, "N", XMoventra.COZA)
                .Add("@COZB", SqlDbType.Char).Value = IIf(VCodLoja = 2188, "N", XMoventra.COZB)
                .Add("@COZC", SqlDbType.Char).Value = IIf(VCodLoja = 2188, "N", XMoventra.COZC)
                .Add("@IMPRA", SqlDbType.Char).Value = XMoventra.IMPRA
                .Add("@IMPRB", SqlDbType.Char).Value = XMoventra.IMPRB
                .Add("@IMPRC", SqlDbType.Char).Value = XMoventra.IMPRC
                .Add("@INDICEAGRU", SqlDbType.NVarChar).Value = XMoventra.INDICEAGRU
                .Add("@PROCESSADO", SqlDbType.Char).Value = XMoventra.PROCESSADO
                .Add("@IMPRESSO", SqlDbType.Char).Value = XMoventra.IMPRESSO
                .Add("@MAIOR", SqlDbType.NVarChar).Value = XMoventra.MAIOR
                .Add("@VALORREAL", SqlDbType.Decimal).Value = XMoventra.VALORREAL
                .Add("@FISCAL", SqlDbType.NVarChar).Value = XMoventra.FISCAL
                .Add("@DEPART", SqlDbType.NVarChar).Value = XMoventra.DEPART
                .Add("@HORA", SqlDbType.NVarChar).Value = XMoventra.HORA
                ' The name is cut to 50 characters before trimming, so a 55-character name keeps
                ' its first 50 characters with trailing spaces removed.
                .Add("@NomeVended", SqlDbType.NVarChar).Value = Mid(XMoventra.NomeVended, 1, 50).Trim()
                .Add("@GRUPO", SqlDbType.NVarChar).Value = XMoventra.GRUPO
                .Add("@MAQUINO", SqlDbType.NVarChar).Value = XMoventra.MAQUINO
                .Add("@HORAI", SqlDbType.NVarChar).Value = XMoventra.HORAI
                .Add("@HORAF", SqlDbType.NVarChar).Value = XMoventra.HORAF
                .Add("@VALOBS", SqlDbType.Decimal).Value = XMoventra.VALOBS
                .Add("@IMPRESSE", SqlDbType.Char).Value = XMoventra.IMPRESSE
                .Add("@IMPRESSI", SqlDbType.Char).Value = XMoventra.IMPRESSI
                .Add("@FUNCIONAR", SqlDbType.Int).Value = mCint(XMoventra.FUNCIONAR)
                .Add("@DESCRITIVO", SqlDbType.NVarChar).Value = Mid(XMoventra.DESCRITIVO, 1, 20)
                .Add("@id_entrega", SqlDbType.BigInt).Value = XMoventra.id_entrega
                .Add("@FIDELIZADO", SqlDbType.Char).Value = XMoventra.FIDELIZADO
                .Add("@Aplicacao", SqlDbType.Char).Value = XMoventra.Aplicacao
                ' This is the only parameter that the VALUES list's @CODLOJA can match. The stored
                ' CODLOJA therefore comes from VCodLoja, not from XMoventra.CODLOJA.
                .Add("@CodLoja", SqlDbType.Int).Value = VCodLoja
                .Add("@IdVinculo", SqlDbType.Int).Value = mCint(XMoventra.idvinculo)
            End With
            ' ExecuteScalar returns the Scope_Identity value, which is converted to Integer on
            ' assignment. A key beyond the Integer range would throw here and go through the
            ' Catch.
            IdRes = cmd.ExecuteScalar
            If IdRes > 0 Then
                XMoventra.IdMoventra = IdRes
                ' Each note is tied to the new row before it is inserted. The notes go in before
                ' the commit, on this command's connection and transaction, so if the note insert
                ' throws, a transaction owned here also undoes the item, and a rollback undoes the
                ' notes too.
                If XMoventra.ListaObsLancada IsNot Nothing Then
                    If XMoventra.ListaObsLancada.Count > 0 Then
                        For Each Obs As ObsLancada In XMoventra.ListaObsLancada
                            Obs.idmoventra = IdRes
                        Next
                        ' This throwaway ObsLancada only serves to call InsereObsLancada, which
                        ' receives the whole list and the same command, so the notes share this
                        ' connection and transaction.
                        Dim DAOobs As New ObsLancada
                        DAOobs.InsereObsLancada(XMoventra.ListaObsLancada, cmd)
                    End If
                End If

                If _tcmd Then
                    cmd.Transaction.Commit()
                End If
                ' IdRes is positive here, so the Boolean result is True. Callers read the actual
                ' key from XMoventra.IdMoventra.
                Return IdRes
            Else
                ' With a caller-owned transaction nothing is rolled back here; the caller decides
                ' what to do with it.
                If _tcmd Then
                    cmd.Transaction.Rollback()
                End If
                Return False
            End If
        Catch ex As Exception
            If _tcmd Then
                cmd.Transaction.Rollback()
            End If
            ' Any owned transaction has already been rolled back at this point. The rethrown
            ' exception is a plain Exception holding only the message, without the original type
            ' or an inner exception.
            Throw New Exception(ex.Message)
        Finally
            ' Only an owned connection is closed. A caller's open connection and transaction stay
            ' usable for the caller's next steps.
            If _tcmd Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies the item into the MySQL table MoventraAPI, using XMoventra.IdMoventra as the row's
    ''' key. It belongs after InsereMoventra has set that key; on a new object the key is 0. Returns
    ''' True when a row was inserted.
    ''' </summary>
    Public Function InsereMoventraAPI(ByVal XMoventra As MovEntra, Optional cmd As MySql.Data.MySqlClient.MySqlCommand = Nothing) As Boolean
        Dim _tcmd As Boolean = False
        Dim _cmd As Boolean = False

        Try
            If cmd Is Nothing Then
                cmd = New MySql.Data.MySqlClient.MySqlCommand
                _cmd = True
            Else
                ' As in InsereMoventra, an open command means the caller owns the connection and
                ' transaction, and this method neither commits nor closes them.
                If cmd.Connection.State <> ConnectionState.Open Then
                    _cmd = True
                End If
            End If
            If _cmd Then
                cmd.Connection = New MySql.Data.MySqlClient.MySqlConnection("server=db.example; user id=appuser; password=<password>; database=appdb")
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction
                _tcmd = True
            End If
            ' Unlike the SQL Server insert, this one has no identity select, no IdVinculo column
            ' and no notes.
            cmd.CommandText = "Insert Into MoventraAPI(IDMOVENTRA,EMPRESA,DATAC,CLIENTE,NUMERO,PRODUTO,VALOR,QUANT,TIPO,OBS,NOMEPROD,COZA,COZB,COZC," &
                                                   "IMPRA,IMPRB,IMPRC,INDICEAGRU,PROCESSADO,IMPRESSO,MAIOR,VALORREAL,FISCAL,DEPART," &
                                                   "HORA,NomeVended,GRUPO,MAQUINO,HORAI,HORAF,VALOBS,CODLOJA,IMPRESSE,IMPRESSI,FUNCIONAR," &
                                                   "id_entrega,FIDELIZADO,Aplicacao) " &
                              "VALUES (@IDMOVENTRA,@EMPRESA,@DATAC,@CLIENTE,@NUMERO,@PRODUTO,@VALOR,@QUANT,@TIPO,@OBS,@NOMEPROD,@COZA,@COZB,@COZC," &
                              "@IMPRA,@IMPRB,@IMPRC,@INDICEAGRU,@PROCESSADO,@IMPRESSO,@MAIOR,@VALORREAL,@FISCAL,@DEPART," &
                              "@HORA,@NomeVended,@GRUPO,@MAQUINO,@HORAI,@HORAF,@VALOBS,@CODLOJA,@IMPRESSE,@IMPRESSI,@FUNCIONAR," &
                              "@id_entrega,@FIDELIZADO,@Aplicacao)"
            cmd.Parameters.Clear()
            With cmd.Parameters
                .Add("@IDMOVENTRA", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XMoventra.IdMoventra
                .Add("@EMPRESA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.EMPRESA
                .Add("@CLIENTE", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XMoventra.CLIENTE
                ' DATAC is passed as the object holds it, without the mCdate step the SQL Server
                ' insert applies.
                .Add("@DATAC", MySql.Data.MySqlClient.MySqlDbType.DateTime).Value = XMoventra.DATAC
                .Add("@NUMERO", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XMoventra.NUMERO
                .Add("@PRODUTO", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XMoventra.PRODUTO
                .Add("@VALOR", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XMoventra.VALOR
                .Add("@QUANT", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XMoventra.QUANT
                .Add("@TIPO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.TIPO
                ' OBS, NOMEPROD and NomeVended are not trimmed or cut here as they are in
                ' InsereMoventra, so longer text reaches MySQL unchanged.
                .Add("@OBS", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.OBS
                .Add("@NOMEPROD", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.NOMEPROD
                ' Same rule as the SQL Server insert: a VCodLoja of 2188 forces "N" into all three
                ' COZ columns.
                .Add("@COZA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = IIf(VCodLoja = 2188, "N", XMoventra.COZA)
                .Add("@COZB", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = IIf(VCodLoja = 2188, "N", XMoventra.COZB)
                .Add("@COZC", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = IIf(VCodLoja = 2188, "N", XMoventra.COZC)
                .Add("@IMPRA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.IMPRA
                .Add("@IMPRB", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.IMPRB
                .Add("@IMPRC", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.IMPRC
                .Add("@INDICEAGRU", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.INDICEAGRU
                .Add("@PROCESSADO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.PROCESSADO
                .Add("@IMPRESSO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.IMPRESSO
                .Add("@MAIOR", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.MAIOR
                .Add("@VALORREAL", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XMoventra.VALORREAL
                .Add("@FISCAL", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.FISCAL
                .Add("@DEPART", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.DEPART
                .Add("@HORA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.HORA
                .Add("@NomeVended", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.NomeVended
                .Add("@GRUPO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.GRUPO
                .Add("@MAQUINO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.MAQUINO
                .Add("@HORAI", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.HORAI
                .Add("@HORAF", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.HORAF
                .Add("@VALOBS", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XMoventra.VALOBS
                .Add("@IMPRESSE", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.IMPRESSE
                .Add("@IMPRESSI", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.IMPRESSI
                .Add("@FUNCIONAR", MySql.Data.MySqlClient.MySqlDbType.Int16).Value = mCint(XMoventra.FUNCIONAR)
                .Add("@DESCRITIVO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XMoventra.DESCRITIVO, 1, 20)
                .Add("@id_entrega", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XMoventra.id_entrega
                .Add("@FIDELIZADO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.FIDELIZADO
                .Add("@Aplicacao", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XMoventra.Aplicacao
                .Add("@CodLoja", MySql.Data.MySqlClient.MySqlDbType.Int16).Value = VCodLoja
            End With
            ' ExecuteNonQuery returns the number of inserted rows. Zero rolls back an owned
            ' transaction and returns False.
            If cmd.ExecuteNonQuery > 0 Then
                If _tcmd Then
                    cmd.Transaction.Commit()
                End If
                Return True
            Else
                If _tcmd Then
                    cmd.Transaction.Rollback()
                End If
                Return False
            End If
        Catch ex As Exception
            If _tcmd Then
                cmd.Transaction.Rollback()
            End If
            Throw New Exception(ex.Message)
        Finally
            If _tcmd Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sets Impresso, Impresse, Impressi, ImpressoWinVideo and ImpresseWinVideo to 'N' on every
    ''' Moventra row with the given id_entrega. Returns True when at least one row changed.
    ''' </summary>
    Public Function HabilitaRegistrosMoventraParaImpressao(ByVal IdEntrega As Long, Optional cmd As SqlCommand = Nothing) As Boolean
        Dim _tcmd As Boolean = False
        Dim _cmd As Boolean = False

        Try
            If cmd Is Nothing Then
                cmd = New SqlCommand
                _cmd = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    _cmd = True
                End If
            End If
            If _cmd Then
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction
                _tcmd = True
            End If
            ' IdEntrega is a Long, so its digits are appended to the statement. For IdEntrega = 57
            ' the filter reads Id_Entrega=57.
            cmd.CommandText = "Set DateFormat DMY " &
                              "Update Moventra Set Impresso='N',Impresse='N',Impressi='N',ImpressoWinVideo='N',ImpresseWinVideo='N' Where Id_Entrega=" & IdEntrega
            If cmd.ExecuteNonQuery > 0 Then
                If _tcmd Then
                    cmd.Transaction.Commit()
                End If
                Return True
            Else
                ' No matching row gives False with nothing committed. An owned connection is still
                ' closed in Finally.
                Return False
            End If
        Catch ex As Exception
            If _tcmd Then
                cmd.Transaction.Rollback()
            End If
            Throw New Exception(ex.Message)
        Finally
            If _tcmd Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs the same reset of the five print flags through the MySQL connection. It changes the
    ''' MySQL table named Moventra, not MoventraAPI.
    ''' </summary>
    Public Function HabilitaRegistrosMoventraParaImpressaoAPI(ByVal IdEntrega As Long, Optional cmd As MySql.Data.MySqlClient.MySqlCommand = Nothing) As Boolean
        Dim _tcmd As Boolean = False
        Dim _cmd As Boolean = False

        Try
            If cmd Is Nothing Then
                cmd = New MySql.Data.MySqlClient.MySqlCommand
                _cmd = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    _cmd = True
                End If
            End If
            If _cmd Then
                cmd.Connection = New MySql.Data.MySqlClient.MySqlConnection("server=db.example; user id=appuser; password=<password>; database=appdb")
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction
                _tcmd = True
            End If
            ' Unlike the SQL Server variant, there is no Set DateFormat prefix. The statement
            ' holds no dates, so only the update runs.
            cmd.CommandText = "Update Moventra Set Impresso='N',Impresse='N',Impressi='N',ImpressoWinVideo='N',ImpresseWinVideo='N' Where Id_Entrega=" & IdEntrega
            If cmd.ExecuteNonQuery > 0 Then
                If _tcmd Then
                    cmd.Transaction.Commit()
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If _tcmd Then
                cmd.Transaction.Rollback()
            End If
            Throw New Exception(ex.Message)
        Finally
            If _tcmd Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Deletes every Moventra row with the given id_entrega. Returns True when at least one row was
    ''' removed.
    ''' </summary>
    Public Function ExcluiRegistrosMoventra(ByVal IdEntrega As Long, Optional cmd As SqlCommand = Nothing) As Boolean
        Dim _tcmd As Boolean = False
        Dim _cmd As Boolean = False

        Try
            If cmd Is Nothing Then
                cmd = New SqlCommand
                _cmd = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    _cmd = True
                End If
            End If
            If _cmd Then
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                cmd.Transaction = cmd.Connection.BeginTransaction
                _tcmd = True
            End If
            cmd.CommandText = "Delete From Moventra " &
                              "Where Id_Entrega=" & IdEntrega
            ' Zero rows deleted rolls back an owned transaction and returns False, so callers can
            ' tell an id_entrega with no rows apart from an actual deletion.
            If cmd.ExecuteNonQuery > 0 Then
                If _tcmd Then
                    cmd.Transaction.Commit()
                End If
                Return True
            Else
                If _tcmd Then
                    cmd.Transaction.Rollback()
                End If
                Return False
            End If
        Catch ex As Exception
            If _tcmd Then
                cmd.Transaction.Rollback()
            End If
            Throw New Exception(ex.Message)
        Finally
            If _tcmd Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads the non-cancelled Moventra rows of one id_entrega, each joined to its Produto row, and
    ''' returns them as new MovEntra objects. Reading needs no transaction, so only the connection
    ''' is owned here.
    ''' </summary>
    Public Function RetornaListaMoventra(ByVal IdEntrega As Long, Optional cmd As SqlCommand = Nothing) As List(Of MovEntra)
        Dim _cmd As Boolean = False

        Try
            If cmd Is Nothing Then
                cmd = New SqlCommand
                _cmd = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    _cmd = True
                End If
            End If
            If _cmd Then
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
            End If
            ' The inner join drops items whose PRODUTO has no Produto row. IsNull makes a null
            ' Cancela count as not cancelled, so only rows marked 'S' are left out.
            cmd.CommandText = "Set DateFormat DMY " &
                              "Select A.*,B.Barra,B.Comissao " &
                              "From Moventra A " &
                              "Inner Join Produto B On (B.Codigo=A.Produto) " &
                              "Where A.Id_Entrega=@IdEntrega And IsNull(A.Cancela,'')<>'S'"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
            Dim X As New List(Of MovEntra)
            ' Using closes the reader even when a read or conversion throws, which frees a
            ' caller's connection for its next command.
            Using reader As SqlDataReader = cmd.ExecuteReader()
                ' With no rows the list stays empty, so callers get an empty list rather than
                ' Nothing.
                If reader.HasRows Then
                    Dim Moventra As MovEntra
                    While reader.Read()
                        Moventra = New MovEntra
                        ' Columns are read by name, so a column missing from the joined result
                        ' makes the reader throw. Properties with no assignment below keep their
                        ' defaults.
                        Moventra.Aplicacao = mCstr(reader("Aplicacao"))
                        Moventra.CAMINHOIMPRESSE = mCstr(reader("CAMINHOIMPRESSE"))
                        Moventra.CAMINHOIMPRESSO = mCstr(reader("CAMINHOIMPRESSO"))
                        Moventra.CLIENTE = mCint(reader("Cliente"))
                        Moventra.CODLOJA = mCint(reader("Codloja"))
                        Moventra.CODOBS = mCstr(reader("CodObs"))
                        Moventra.COMBO = mCstr(reader("Combo"))
                        Moventra.Comissao = mCstr(reader("Comissao"))
                        Moventra.COZA = mCstr(reader("CozA"))
                        Moventra.COZB = mCstr(reader("CozB"))
                        Moventra.COZC = mCstr(reader("CozC"))
                        Moventra.DATAC = mCdate(reader("DataC"))
                        Moventra.DATAIMPRESSE = mCdate(reader("DataImpresse"))
                        Moventra.DATAIMPRESSO = mCdate(reader("DATAIMPRESSO"))
                        Moventra.DEPART = mCstr(reader("DEPART"))
                        Moventra.DESCRITIVO = mCstr(reader("DESCRITIVO"))
                        Moventra.DIASLOCACAO = mCint(reader("DIASLOCACAO"))
                        Moventra.EMPRESA = mCstr(reader("Empresa"))
                        Moventra.FIDELIZADO = mCdec(reader("Fidelizado"))
                        Moventra.FISCAL = mCstr(reader("Fiscal"))
                        Moventra.FuncAssumiuProducao = mCint(reader("FuncAssumiuProducao"))
                        Moventra.FUNCIONAP = mCstr(reader("FUNCIONAP"))
                        Moventra.FUNCIONAR = mCstr(reader("FUNCIONAR"))
                        Moventra.GRUPO = mCstr(reader("GRUPO"))
                        Moventra.HORA = mCstr(reader("Hora"))
                        Moventra.HORAF = mCstr(reader("HoraF"))
                        Moventra.HORAI = mCstr(reader("HoraI"))
                        Moventra.IDCOMBO = mCint(reader("IdCombo"))
                        Moventra.IdMoventra = mCint(reader("IdMoventra"))
                        Moventra.idvinculo = mCint(reader("IdVinculo"))
                        Moventra.id_entrega = mCint(reader("Id_Entrega"))
                        Moventra.IMPRA = mCstr(reader("ImprA"))
                        Moventra.IMPRB = mCstr(reader("ImprB"))
                        Moventra.IMPRC = mCstr(reader("ImprC"))
                        Moventra.IMPRESSE = mCstr(reader("Impresse"))
                        Moventra.IMPRESSI = mCstr(reader("Impressi"))
                        Moventra.IMPRESSO = mCstr(reader("Impresso"))
                        Moventra.INDICEAGRU = mCstr(reader("IndiceAgru"))
                        Moventra.MAIOR = mCstr(reader("Maior"))
                        Moventra.MAQUINO = mCstr(reader("Maquino"))
                        Moventra.NOMEPROD = mCstr(reader("NomeProd"))
                        Moventra.NomeVended = mCstr(reader("NomeVended"))
                        Moventra.NUMERO = mCint(reader("Numero"))
                        Moventra.OBS = mCstr(reader("Obs"))
                        Moventra.PROCESSADO = mCstr(reader("Processado"))
                        Moventra.PRODUTO = mCint(reader("Produto"))
                        Moventra.QUANT = mCdec(reader("Quant"))
                        Moventra.TIPO = mCstr(reader("Tipo"))
                        Moventra.VALOBS = mCdec(reader("ValObs"))
                        Moventra.VALOR = mCdec(reader("Valor"))
                        ' Barras comes from the joined Produto row's Barra column, not from
                        ' Moventra.
                        Moventra.Barras = mCstr(reader("Barra"))
                        X.Add(Moventra)
                    End While
                End If
            End Using
            Return X
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Only a connection opened here is closed; a caller's connection stays open.
            If _cmd Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
End Class
