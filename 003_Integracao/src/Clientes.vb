' Looks up, inserts and updates rows of the Clientes table. Each customer carries two internal
' keys, Codigo and the IdClientes value that SCOPE_IDENTITY returns, plus one column per external
' order source holding that source's customer ID. RetornaCliente does the matching: it queries by
' each external ID it is given, and only when none matches does it fall back to CPF or telephone,
' in which case it writes one of the given IDs onto the found row through AlteraCliente. A
' returned object whose CODIGO is still 0 means no row matched, and InsereCliente creates a row
' and hands back its new Codigo. AtualizaTelefoneCliente targets rows by Codigo while
' AlteraCliente targets them by IdClientes, so the object passed must carry the right key. Every
' method rethrows failures as a plain Exception carrying only the original message.
Imports System.Data.SqlClient

''' <summary>
''' Holds one row of the Clientes table. It also provides the lookup, insert and update methods that
''' move customer rows between marketplace orders and that table. Every method opens its own
''' connection from ConexaoTaltatix.
''' </summary>
Public Class Clientes
    ''' <summary>
    ''' Returns a filled Clientes object, or one with CODIGO 0 when nothing matches. The ID blocks
    ''' below are independent Ifs, not an ElseIf chain. When several IDs are passed, each one is
    ''' queried and every block that finds a row overwrites the shared fields, so the last matching
    ''' block wins. The ID property set by an earlier block stays on the object. A block that finds
    ''' nothing leaves earlier values untouched. CPF and Telefone are consulted only after all ID
    ''' lookups have failed to set CODIGO.
    ''' </summary>
    Public Function RetornaCliente(Optional ByVal IdClienteIFood As Int64 = 0, Optional ByVal IdClienteZENVAFEN As Int64 = 0, Optional ByVal IdClienteNeemo As Int64 = 0, Optional ByVal IdClienteMelrelio As String = "", Optional ByVal IdClienteWabiz As String = "", Optional ByVal IdClienteDeliveryDireto As String = "", Optional ByVal IdClienteValvonex As String = "", Optional ByVal IdClienteIFoodAPI As Int64 = 0, Optional ByVal IdClienteUberEats As String = "", Optional ByVal IdClienteUaiRango As String = "", Optional ByVal IdClienteDeliveryMuch As String = "", Optional ByVal IdClienteByFood As String = "", Optional ByVal IdClientePediZap As String = "", Optional ByVal IdClienteAnotaAi As String = "", Optional ByVal IdClienteELREBEX As String = "", Optional ByVal IdClientePedZap As String = "", Optional ByVal IdClienteRappi As String = "", Optional ByVal IdClienteIFoodMerchant As String = "", Optional ByVal IdClienteGloriaFood As String = "", Optional ByVal IdClienteMeuCardapio As String = "", Optional ByVal IdClienteAmericanas As String = "", Optional ByVal IdClienteGoomer As String = "", Optional CPF As String = "", Optional Telefone As String = "", Optional ByVal IdClienteCardapioWeb As String = "") As Clientes
        ' The same command object is reused for every lookup below, so its CommandText and
        ' Parameters must be reset before each query that needs them.
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
        ' The connection is opened before the Try. An exception from Open therefore reaches the
        ' caller as its original type, without passing through the Catch or the Finally.
        cmd.Connection.Open()
        Dim Cliente As New Clientes
        ' CODIGO 0 is the not-found marker. The CPF/telephone fallback runs only while it is still
        ' 0, and a caller receiving the object can test it the same way.
        Cliente.CODIGO = 0
        Try
            ' The two numeric IDs treat the default 0, and any negative value, as not given. Their
            ' value is placed into the SQL text through mCint rather than sent as a parameter, so
            ' these first two queries add nothing to Parameters and run with it empty.
            If IdClienteZENVAFEN > 0 Then
                cmd.CommandText = "Select * from Clientes Where IdClienteZENVAFEN = " & mCint(IdClienteZENVAFEN)
                ' Only the first row is read. If several Clientes rows share this ID, the one
                ' returned is whichever the server yields first, since no ORDER BY fixes the
                ' choice.
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        ' Setting CODIGO from the row is what later suppresses the CPF/telephone
                        ' fallback; a matched row whose Codigo is 0 would leave the fallback
                        ' enabled.
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        ' Only this block's own ID property is copied. The other ID properties
                        ' keep their defaults unless another block sets them, so an object found
                        ' by an ID lookup holds just the ID it was found by.
                        Cliente.IdClienteZENVAFEN = mCint(dr("IdClienteZENVAFEN"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    ' A reader must be closed before the same connection can open another one for
                    ' the next block. End Using closes it as well, so either is enough.
                    dr.Close()
                End Using
            End If
            ' If both numeric IDs are given and both match, this block's row replaces the fields
            ' read above. Cliente.IdClienteZENVAFEN still keeps the value set by the previous
            ' block, even when it belongs to a different row.
            If IdClienteNeemo > 0 Then
                cmd.CommandText = "Select * from Clientes Where IdClienteNeemo = " & mCint(IdClienteNeemo)
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteNeemo = mCint(dr("IdClienteNeemo"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            ' From here on, a string ID counts as given only when its trimmed text is non-empty
            ' and not "0"; with "" or " 0 " the block is skipped. In this block the parameter gets
            ' the untrimmed input and the column is compared as stored, unlike the blocks after
            ' it, which trim both sides.
            If IdClienteMelrelio.Trim.Length > 0 And IdClienteMelrelio.Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where IdClienteMelrelio = @IdCliente"
                ' Clearing is required because the command is reused. Without it, a second
                ' @IdCliente would be added beside the first, and SQL Server would reject the
                ' batch for declaring the same variable twice. Every parameterised block repeats
                ' this Clear for the same reason.
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteMelrelio)
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteMelrelio = mCstr(dr("IdClienteMelrelio"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteWabiz).Trim.Length > 0 And mCstr(IdClienteWabiz).Trim <> "0" Then
                ' LTRIM(RTRIM()) on the column plus .Trim on the value make padding on either side
                ' irrelevant. For example, a stored " 8841 " and an input "8841 " both reduce to
                ' "8841" and match. Every later ID block compares the same way.
                cmd.CommandText = "Select * From Clientes Where Ltrim(Rtrim(IdClienteWabiz)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteWabiz).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteWabiz = mCstr(dr("IdClienteWabiz"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteDeliveryDireto).Trim.Length > 0 And mCstr(IdClienteDeliveryDireto).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(idClienteDeliveryDireto)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteDeliveryDireto).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        ' Here the ID is copied before the other columns rather than after FONE as
                        ' in the other blocks. All values come from the same row, so the order of
                        ' these assignments has no effect.
                        Cliente.IdClienteDeliveryDireto = mCstr(dr("IdClienteDeliveryDireto"))
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteValvonex).Trim.Length > 0 And mCstr(IdClienteValvonex).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteValvonex)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteValvonex).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteValvonex = mCstr(dr("IdClienteValvonex"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteUberEats).Trim.Length > 0 And mCstr(IdClienteUberEats).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteUberEats)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteUberEats).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteUberEats = mCstr(dr("IdClienteUberEats"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteUaiRango).Trim.Length > 0 And mCstr(IdClienteUaiRango).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteUaiRango)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteUaiRango).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteUaiRango = mCstr(dr("IdClienteUaiRango"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteDeliveryMuch).Trim.Length > 0 And mCstr(IdClienteDeliveryMuch).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteDeliveryMuch)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteDeliveryMuch).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteDeliveryMuch = mCstr(dr("IdClienteDeliveryMuch"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteByFood).Trim.Length > 0 And mCstr(IdClienteByFood).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteByFood)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteByFood).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteByFood = mCstr(dr("IdClienteByFood"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClientePediZap).Trim.Length > 0 And mCstr(IdClientePediZap).Trim <> "0" Then
                ' The parameter is named PediZap, but the column searched and read back is
                ' IdCliente2RS. InsereCliente and AlteraCliente write the same property to that
                ' column, so the mapping must stay consistent in all three places.
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdCliente2RS)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClientePediZap).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClientePediZap = mCstr(dr("IdCliente2RS"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteAnotaAi).Trim.Length > 0 And mCstr(IdClienteAnotaAi).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteAnotaAi)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteAnotaAi).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteAnotaAi = mCstr(dr("IdClienteAnotaAi"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteELREBEX).Trim.Length > 0 And mCstr(IdClienteELREBEX).Trim <> "0" Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteELREBEX)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteELREBEX).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteELREBEX = mCstr(dr("IdClienteELREBEX"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            ' From this block through the IdClienteGoomer block, the test is a trimmed length
            ' above 1 instead of the non-empty-and-not-"0" test used earlier. Any single-character
            ' ID is therefore skipped: "0" is skipped, but so is "7", while "07" is searched.
            If mCstr(IdClientePedZap).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClientePedZap)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClientePedZap).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClientePedZap = mCstr(dr("IdClientePedZap"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteRappi).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteRappi)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteRappi).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteRappi = mCstr(dr("IdClienteRappi"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteIFoodMerchant).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteIFoodMerchant)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteIFoodMerchant).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteIFoodMerchant = mCstr(dr("IdClienteIFoodMerchant"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteGloriaFood).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteGloriaFood)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteGloriaFood).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteGloriaFood = mCstr(dr("IdClienteGloriaFood"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteMeuCardapio).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteMeuCardapio)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteMeuCardapio).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteMeuCardapio = mCstr(dr("IdClienteMeuCardapio"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteAmericanas).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteAmericanas)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteAmericanas).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteAmericanas = mCstr(dr("IdClienteAmericanas"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            If mCstr(IdClienteGoomer).Trim.Length > 1 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteGoomer)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteGoomer).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteGoomer = mCstr(dr("IdClienteGoomer"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            ' This lookup only requires a non-empty trimmed value, so "0" is searched here like
            ' any other text.
            If mCstr(IdClienteCardapioWeb).Trim.Length > 0 Then
                cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(IdClienteCardapioWeb)) = @IdCliente"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@IdCliente", SqlDbType.VarChar).Value = mCstr(IdClienteCardapioWeb).Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        Cliente.IdClienteCardapioWeb = mCstr(dr("IdClienteCardapioWeb"))
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                    End If
                    dr.Close()
                End Using
            End If
            ' This fallback is reached only when every ID lookup was skipped or found no row, and
            ' only when a CPF or telephone was supplied. A customer already matched by an external
            ' ID is never re-checked against CPF or phone.
            If Cliente.CODIGO = 0 And (CPF.Trim.Length > 0 Or Telefone.Trim.Length > 0) Then
                ' CPF takes precedence. When both CPF and Telefone are given, only the CPF query
                ' runs, and if it finds nothing the telephone is not tried. For example, an
                ' unknown CPF plus a phone that is on file still returns CODIGO 0.
                If CPF.Trim.Length > 0 Then
                    cmd.CommandText = "Select * from Clientes Where Ltrim(Rtrim(CPF)) = @CPF"
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CPF", SqlDbType.VarChar).Value = CPF.Trim
                ElseIf Telefone.Trim.Length > 0 Then
                    ' One telephone value is checked against both the Fone and the Celular
                    ' columns, so a number stored in either one matches.
                    cmd.CommandText = "Select * from Clientes Where Dbo.RetornaSomenteNumero(Fone) = @Telefone Or Dbo.RetornaSomenteNumero(Celular) = @Telefone"
                    cmd.Parameters.Clear()
                    ' The input goes through RetornaSomenteNumero, and each stored Fone and
                    ' Celular through the database function Dbo.RetornaSomenteNumero. The
                    ' comparison is between the two functions' outputs, not the raw strings, so
                    ' both must produce the same form for a match.
                    cmd.Parameters.Add("@Telefone", SqlDbType.VarChar).Value = RetornaSomenteNumero(Telefone)
                End If

                ' Runs whichever of the two queries was prepared above. As with the ID lookups,
                ' only the first matching row is used.
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Cliente.BAIRRO = mCstr(dr("Bairro"))
                        Cliente.CELULAR = mCstr(dr("Celular"))
                        Cliente.CEP = mCstr(dr("Cep"))
                        Cliente.CIDADE = mCstr(dr("Cidade"))
                        Cliente.CODIGO = mCint(dr("Codigo"))
                        Cliente.CODLOJA = mCint(dr("Codloja"))
                        Cliente.CPF = mCstr(dr("Cpf"))
                        Cliente.EMAIL = mCstr(dr("Email"))
                        Cliente.ENDER = mCstr(dr("Ender"))
                        Cliente.ENDERENT = mCstr(dr("EnderEnt"))
                        Cliente.ESTADO = mCstr(dr("Estado"))
                        Cliente.FIDELIZACAO = mCdec(dr("Fidelizacao"))
                        Cliente.FIDELIZADO = mCstr(dr("Fidelizado"))
                        Cliente.FONE = mCstr(dr("Fone"))
                        ' Every external-ID column is copied from the row before one is overridden
                        ' below, because AlteraCliente writes all of these columns from the
                        ' object. Without this copy, the update would replace IDs already stored
                        ' for other sources with the object's empty defaults.
                        Cliente.IdClienteZENVAFEN = mCint(dr("IdClienteZENVAFEN"))
                        Cliente.IdClienteNeemo = mCint(dr("IdClienteNeemo"))
                        Cliente.IdClienteMelrelio = mCstr(dr("IdClienteMelrelio"))
                        Cliente.IdClienteWabiz = mCstr(dr("IdClienteWabiz"))
                        Cliente.IdClienteValvonex = mCstr(dr("IdClienteValvonex"))
                        Cliente.IdClienteUberEats = mCstr(dr("IdClienteUberEats"))
                        Cliente.IdClienteUaiRango = mCstr(dr("IdClienteUaiRango"))
                        Cliente.IdClienteDeliveryMuch = mCstr(dr("IdClienteDeliveryMuch"))
                        Cliente.IdClienteByFood = mCstr(dr("IdClienteByFood"))
                        Cliente.IdClientePediZap = mCstr(dr("IdCliente2RS"))
                        Cliente.IdClienteAnotaAi = mCstr(dr("IdClienteAnotaAi"))
                        Cliente.IdClienteELREBEX = mCstr(dr("IdClienteELREBEX"))
                        Cliente.IdClientePedZap = mCstr(dr("IdClientePedZap"))
                        Cliente.IdClienteRappi = mCstr(dr("IdClienteRappi"))
                        ' This is the only place RetornaCliente fills IdClienteAiqFome. There is
                        ' no lookup by that column and no parameter for it, so the stored value is
                        ' simply carried through to the update.
                        Cliente.IdClienteAiqFome = mCstr(dr("IdClienteAiqFome"))
                        Cliente.IdClienteIFoodMerchant = mCstr(dr("IdClienteIfoodMerchant"))
                        Cliente.IdClienteGloriaFood = mCstr(dr("IdClienteGloriaFood"))
                        Cliente.IdClienteMeuCardapio = mCstr(dr("IdClienteMeuCardapio"))
                        Cliente.IdClienteAmericanas = mCstr(dr("IdClienteAmericanas"))
                        Cliente.IdClienteGoomer = mCstr(dr("IdClienteGoomer"))
                        Cliente.IdClienteDeliveryDireto = mCstr(dr("IdClienteDeliveryDireto"))
                        Cliente.IdClienteCardapioWeb = mCstr(dr("IdClienteCardapioWeb"))
                        ' Only one marketplace ID is linked per call: the first non-empty one in
                        ' this fixed order, starting at Goomer and ending with ZENVAFEN and then
                        ' CardapioWeb. Any other IDs passed in the same call are not copied onto
                        ' the record found by CPF or phone.
                        If mCstr(IdClienteGoomer).Trim.Length > 0 Then
                            Cliente.IdClienteGoomer = IdClienteGoomer.Trim
                        ElseIf mCstr(IdClienteAmericanas).Trim.Length > 0 Then
                            Cliente.IdClienteAmericanas = IdClienteAmericanas.Trim
                        ElseIf mCstr(IdClienteMeuCardapio).Trim.Length > 0 Then
                            Cliente.IdClienteMeuCardapio = IdClienteMeuCardapio.Trim
                        ElseIf mCstr(IdClienteGloriaFood).Trim.Length > 0 Then
                            Cliente.IdClienteGloriaFood = IdClienteGloriaFood.Trim
                        ElseIf mCstr(IdClienteIFoodMerchant).Trim.Length > 0 Then
                            Cliente.IdClienteIFoodMerchant = IdClienteIFoodMerchant.Trim
                        ElseIf mCstr(IdClienteRappi).Trim.Length > 0 Then
                            Cliente.IdClienteRappi = IdClienteRappi.Trim
                        ElseIf mCstr(IdClientePedZap).Trim.Length > 0 Then
                            Cliente.IdClientePedZap = IdClientePedZap.Trim
                        ElseIf mCstr(IdClienteELREBEX).Trim.Length > 0 Then
                            Cliente.IdClienteELREBEX = IdClienteELREBEX.Trim
                        ElseIf mCstr(IdClienteAnotaAi).Trim.Length > 0 Then
                            Cliente.IdClienteAnotaAi = IdClienteAnotaAi.Trim
                        ElseIf mCstr(IdClientePediZap).Trim.Length > 0 Then
                            Cliente.IdClientePediZap = IdClientePediZap.Trim
                        ElseIf mCstr(IdClienteByFood).Trim.Length > 0 Then
                            Cliente.IdClienteByFood = IdClienteByFood.Trim
                        ElseIf mCstr(IdClienteDeliveryMuch).Trim.Length > 0 Then
                            Cliente.IdClienteDeliveryMuch = IdClienteDeliveryMuch.Trim
                        ElseIf mCstr(IdClienteUaiRango).Trim.Length > 0 Then
                            Cliente.IdClienteUaiRango = IdClienteUaiRango.Trim
                        ElseIf mCstr(IdClienteUberEats).Trim.Length > 0 Then
                            Cliente.IdClienteUberEats = IdClienteUberEats.Trim
                        ElseIf mCstr(IdClienteValvonex).Trim.Length > 0 Then
                            Cliente.IdClienteValvonex = IdClienteValvonex.Trim
                        ElseIf mCstr(IdClienteDeliveryDireto).Length > 0 Then
                            Cliente.IdClienteDeliveryDireto = IdClienteDeliveryDireto.Trim
                        ElseIf mCstr(IdClienteWabiz).Trim.Length > 0 Then
                            Cliente.IdClienteWabiz = IdClienteWabiz.Trim
                        ElseIf IdClienteMelrelio.Trim.Length > 0 And IdClienteMelrelio.Trim <> "0" Then
                            Cliente.IdClienteMelrelio = IdClienteMelrelio.Trim
                        ElseIf IdClienteNeemo > 0 Then
                            Cliente.IdClienteNeemo = IdClienteNeemo
                        ElseIf IdClienteZENVAFEN > 0 Then
                            Cliente.IdClienteZENVAFEN = IdClienteZENVAFEN
                        ElseIf Val(IdClienteCardapioWeb) > 0 Then
                            Cliente.IdClienteCardapioWeb = IdClienteCardapioWeb
                        End If
                        ' The rest of the row is copied after the ID choice. IDCLIENTES in
                        ' particular must be set before AlteraCliente, which updates the row whose
                        ' IdClientes equals it.
                        Cliente.IDCLIENTES = mCint(dr("IdClientes"))
                        Cliente.NOME = mCstr(dr("Nome"))
                        Cliente.NUMERO = mCstr(dr("Numero"))
                        Cliente.OBSCLI = mCstr(dr("ObsCli"))
                        Cliente.RG = mCstr(dr("RG"))
                        Cliente.SITUACAO = mCstr(dr("Situacao"))
                        ' The reader is closed before the update, which AlteraCliente runs on a
                        ' connection of its own; every column it needs has already been copied
                        ' into Cliente.
                        dr.Close()
                        ' Persists the linked ID, so the next call with the same external ID finds
                        ' the row in the ID phase instead of falling back to CPF or phone. The
                        ' update takes every value from Cliente itself, including the ID columns
                        ' copied above. Its Boolean result is not used, and an exception from it
                        ' passes through this method's Catch.
                        Cliente.AlteraCliente(Cliente, 0, IdClienteZENVAFEN, IdClienteNeemo, IdClienteMelrelio, IdClienteWabiz, IdClienteValvonex, IdClienteUberEats, IdClienteUaiRango, IdClienteDeliveryMuch, IdClienteByFood, IdClientePediZap, IdClienteAnotaAi, IdClienteELREBEX, IdClientePedZap, IdClienteRappi, IdClienteAiqFome, IdClienteIFoodMerchant, IdClienteGloriaFood, IdClienteMeuCardapio, IdClienteAmericanas, IdClienteGoomer, IdClienteDeliveryDireto)
                    Else
                        ' No CPF or telephone match: Cliente goes back with CODIGO 0 and nothing
                        ' is written to the database.
                        dr.Close()
                    End If
                End Using
            End If
            ' The same object is returned on every path that does not throw, so callers tell found
            ' from not found only by CODIGO.
            Return Cliente
        Catch ex As Exception
            ' Because this Catch wraps the whole body, a failure inside the AlteraCliente call
            ' above also surfaces here. A caller cannot tell a lookup failure from an update
            ' failure by exception type.
            Throw New Exception(ex.Message)
        Finally
            ' Runs after both a return and a throw, so the connection opened at the top is closed
            ' whichever branch was taken.
            cmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Writes Cliente.FONE into the Fone column of rows whose Codigo equals Cliente.CODIGO, and
    ''' reports whether any row changed. It returns False without touching the database when Cliente
    ''' is Nothing, CODIGO is 0 or negative, or FONE trims to empty. It keys on Codigo, not on
    ''' IdClientes as AlteraCliente does, so every row sharing that Codigo gets the phone.
    ''' </summary>
    Public Function AtualizaTelefoneCliente(Cliente As Clientes) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
        Try
            ' AndAlso short-circuits, so CODIGO and FONE are not read when Cliente is Nothing.
            ' FONE is checked trimmed but written as given, so " 5551234 " passes and is stored
            ' with its spaces.
            If Cliente IsNot Nothing AndAlso Cliente.CODIGO > 0 AndAlso Cliente.FONE.Trim.Length > 0 Then
                ' The connection opens only inside the guard, so a rejected call never opens one,
                ' and the Finally below must cope with a connection that was never opened.
                cmd.Connection.Open()
                cmd.CommandText = "Update Clientes Set Fone=@Fone Where Codigo=@Codigo"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@Fone", SqlDbType.VarChar).Value = Cliente.FONE
                cmd.Parameters.Add("@Codigo", SqlDbType.BigInt).Value = Cliente.CODIGO
                ' ExecuteNonQuery returns the number of rows affected; 0 means no row had this
                ' Codigo.
                If cmd.ExecuteNonQuery > 0 Then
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
            ' State is a ConnectionState value used as a Boolean. Closed is 0 and converts to
            ' False, and Open is 1 and converts to True. Close is therefore skipped when the guard
            ' above returned False before opening.
            If cmd.Connection.State Then cmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Adds one row from the Cliente object's fields and returns the new row's Codigo. It returns 0
    ''' when no identity comes back or the new row cannot be read back. Codigo is allocated by the
    ''' INSERT itself. The identity generated by the insert is what the method uses as IdClientes to
    ''' locate the row afterwards.
    ''' </summary>
    Public Function InsereCliente(Cliente As Clientes, ByVal IdClienteIFood As Int64, ByVal IdClienteZENVAFEN As Int64, ByVal IdClienteNeemo As Int64, ByVal IdClienteMelrelio As String, ByVal IdClienteWabiz As String, ByVal IdClienteValvonex As String, ByVal IdClienteUberEats As String, ByVal IdClienteUaiRango As String, ByVal IdClienteDeliveryMuch As String, ByVal IdClienteByFood As String, ByVal IdClientePediZap As String, ByVal IdClienteAnotaAi As String, ByVal IdClienteELREBEX As String, ByVal IdClientePedZap As String, ByVal IdClienteRaapi As String, ByVal IdClienteAiqFome As String, ByVal IdClienteIFoodMerchant As String, ByVal IdClienteGloriaFood As String, Optional ByVal IdClienteMeuCardapio As String = "", Optional ByVal IdClienteAmericanas As String = "", Optional ByVal IdClienteGoomer As String = "", Optional ByVal IdClienteDeliveryDireto As String = "", Optional ByVal IdClienteCardapioWeb As String = "") As Int64
        Dim cmd As New SqlClient.SqlCommand
        ' SCOPE_IDENTITY yields a numeric value that is converted to Int32 when assigned here. An
        ' identity above Int32.MaxValue throws an OverflowException, which is reported through the
        ' Catch.
        Dim Result As Int32
        Dim CliRet As New Clientes
        Try
            ' The new Codigo is MAX(Codigo)+1 over the whole table. MAX is an aggregate with no
            ' GROUP BY, so the SELECT yields exactly one row even for an empty table, where ISNULL
            ' turns the NULL maximum into 0 and the first row gets 1. With a highest Codigo of 41,
            ' the new row gets 42. Data is stamped by GETDATE() on the server. The trailing SELECT
            ' is the only statement that returns a result set, so ExecuteScalar receives the
            ' identity generated by this insert.
            cmd.CommandText = "Insert Into Clientes (Codigo,NOME,ENDER,CIDADE,ESTADO,CEP,BAIRRO,FONE,CPF,RG,ENDERENT,CELULAR,EMAIL,OBSCLI,FIDELIZACAO,NUMERO,CODLOJA,FIDELIZADO,SITUACAO,IdClienteIFood,Data,IdClienteZENVAFEN,IdClienteNeemo,IdClienteMelrelio,IdClienteWabiz,IdClienteValvonex,IdClienteUberEats,IdClienteUaiRango,IdClienteDeliveryMuch,IdClienteByFood,IdCliente2RS,IdClienteAnotaAi,IdClienteELREBEX,IdClientePedZap,IdClienteRappi,IdClienteAiqFome,IdClienteIfoodMerchant,IdClienteGloriaFood,IdClienteMeuCardapio,IdClienteAmericanas,IdClienteGoomer,IdClienteDeliveryDireto,IdClienteCardapioWeb) " & _
                            " Select IsNull(Max(Codigo),0) + 1,@NOME,@ENDER,@CIDADE,@ESTADO,@CEP,@BAIRRO,@FONE,@CPF,@RG,@ENDERENT,@CELULAR,@EMAIL,@OBSCLI,@FIDELIZACAO,@NUMERO,@CODLOJA,@FIDELIZADO,@SITUACAO,@IdClienteIFood,Getdate(),@IdClienteZENVAFEN,@IdClienteNeemo,@IdClienteMelrelio,@IdClienteWabiz,@IdClienteValvonex,@IdClienteUberEats,@IdClienteUaiRango,@IdClienteDeliveryMuch,@IdClienteByFood,@IdClientePediZap,@IdClienteAnotaAi,@IdClienteELREBEX,@IdClientePedZap,@IdClienteRappi,@IdClienteAiqFome,@IdClienteIfoodMerchant,@IdClienteGloriaFood,@IdClienteMeuCardapio,@IdClienteAmericanas,@IdClienteGoomer,@IdClienteDeliveryDireto,@IdClienteCardapioWeb From Clientes; Select Scope_Identity()"
            cmd.Parameters.Clear()
            ' Mid(text, 1, n) keeps at most the first n characters and leaves shorter text whole.
            ' A 120-character name is stored as its first 100; the other limits below work the
            ' same way.
            cmd.Parameters.Add("@NOME", SqlDbType.NVarChar).Value = Mid(Cliente.NOME, 1, 100)
            cmd.Parameters.Add("@ENDER", SqlDbType.NVarChar).Value = Mid(Cliente.ENDER, 1, 100)
            cmd.Parameters.Add("@CIDADE", SqlDbType.NVarChar).Value = Mid(Cliente.CIDADE, 1, 60)
            ' ESTADO keeps only 2 characters, so any longer state text is cut to its first two.
            cmd.Parameters.Add("@ESTADO", SqlDbType.NVarChar).Value = Mid(Cliente.ESTADO, 1, 2)
            cmd.Parameters.Add("@CEP", SqlDbType.NVarChar).Value = Mid(Cliente.CEP, 1, 9)
            cmd.Parameters.Add("@BAIRRO", SqlDbType.NVarChar).Value = Mid(Cliente.BAIRRO, 1, 45)
            cmd.Parameters.Add("@FONE", SqlDbType.NVarChar).Value = Mid(Cliente.FONE, 1, 30)
            cmd.Parameters.Add("@CPF", SqlDbType.NVarChar).Value = Mid(Cliente.CPF, 1, 18)
            cmd.Parameters.Add("@RG", SqlDbType.NVarChar).Value = Mid(Cliente.RG, 1, 20)
            cmd.Parameters.Add("@ENDERENT", SqlDbType.NVarChar).Value = Mid(Cliente.ENDERENT, 1, 130)
            cmd.Parameters.Add("@CELULAR", SqlDbType.NVarChar).Value = Mid(Cliente.CELULAR, 1, 30)
            cmd.Parameters.Add("@EMAIL", SqlDbType.NVarChar).Value = Mid(Cliente.EMAIL, 1, 100)
            ' OBSCLI is the only text column sent without a length cut.
            cmd.Parameters.Add("@OBSCLI", SqlDbType.NVarChar).Value = mCstr(Cliente.OBSCLI)
            cmd.Parameters.Add("@FIDELIZACAO", SqlDbType.Decimal).Value = mCdec(Cliente.FIDELIZACAO)
            cmd.Parameters.Add("@NUMERO", SqlDbType.NVarChar).Value = Mid(Cliente.NUMERO, 1, 30)
            ' FIDELIZADO and SITUACAO are cut to their first character.
            cmd.Parameters.Add("@FIDELIZADO", SqlDbType.NVarChar).Value = Mid(Cliente.FIDELIZADO, 1, 1)
            cmd.Parameters.Add("@SITUACAO", SqlDbType.NVarChar).Value = Mid(Cliente.SITUACAO, 1, 1)
            cmd.Parameters.Add("@IdClienteIFood", SqlDbType.BigInt).Value = mCint(Cliente.IdClienteIFood, 0)
            cmd.Parameters.Add("@IdClienteZENVAFEN", SqlDbType.BigInt).Value = mCint(Cliente.IdClienteZENVAFEN, 0)
            cmd.Parameters.Add("@IdClienteNeemo", SqlDbType.BigInt).Value = mCint(Cliente.IdClienteNeemo, 0)
            cmd.Parameters.Add("@IdClienteMelrelio", SqlDbType.VarChar).Value = mCstr(Cliente.IdClienteMelrelio)
            ' The remaining string IDs are sent exactly as the object holds them, with no trimming
            ' or length cut.
            cmd.Parameters.Add("@IdClienteWabiz", SqlDbType.VarChar).Value = Cliente.IdClienteWabiz
            cmd.Parameters.Add("@IdClienteValvonex", SqlDbType.VarChar).Value = Cliente.IdClienteValvonex
            cmd.Parameters.Add("@IdClienteUberEats", SqlDbType.VarChar).Value = Cliente.IdClienteUberEats
            cmd.Parameters.Add("@IdClienteUaiRango", SqlDbType.VarChar).Value = Cliente.IdClienteUaiRango
            cmd.Parameters.Add("@IdClienteDeliveryMuch", SqlDbType.VarChar).Value = Cliente.IdClienteDeliveryMuch
            cmd.Parameters.Add("@IdClienteByFood", SqlDbType.VarChar).Value = Cliente.IdClienteByFood
            ' The object's IdClientePediZap fills @IdClientePediZap, which the SQL places in the
            ' IdCliente2RS column.
            cmd.Parameters.Add("@IdClientePediZap", SqlDbType.VarChar).Value = Cliente.IdClientePediZap
            cmd.Parameters.Add("@IdClienteAnotaAi", SqlDbType.VarChar).Value = Cliente.IdClienteAnotaAi
            cmd.Parameters.Add("@IdClienteELREBEX", SqlDbType.VarChar).Value = Cliente.IdClienteELREBEX
            cmd.Parameters.Add("@IdClientePedZap", SqlDbType.VarChar).Value = Cliente.IdClientePedZap
            cmd.Parameters.Add("@IdClienteRappi", SqlDbType.VarChar).Value = Cliente.IdClienteRappi
            cmd.Parameters.Add("@IdClienteAiqFome", SqlDbType.VarChar).Value = Cliente.IdClienteAiqFome
            cmd.Parameters.Add("@IdClienteIfoodMerchant", SqlDbType.VarChar).Value = Cliente.IdClienteIFoodMerchant
            cmd.Parameters.Add("@IdClienteGloriaFood", SqlDbType.VarChar).Value = Cliente.IdClienteGloriaFood
            cmd.Parameters.Add("@IdClienteMeuCardapio", SqlDbType.VarChar).Value = Cliente.IdClienteMeuCardapio
            cmd.Parameters.Add("@IdClienteAmericanas", SqlDbType.VarChar).Value = Cliente.IdClienteAmericanas
            cmd.Parameters.Add("@IdClienteGoomer", SqlDbType.VarChar).Value = Cliente.IdClienteGoomer
            cmd.Parameters.Add("@IdClienteDeliveryDireto", SqlDbType.VarChar).Value = Cliente.IdClienteDeliveryDireto
            cmd.Parameters.Add("@IdClienteCardapioWeb", SqlDbType.VarChar).Value = Cliente.IdClienteCardapioWeb
            ' CODLOJA is taken from VCodLoja, not from Cliente.CODLOJA, so a store code set on the
            ' object is not what gets stored.
            cmd.Parameters.Add("@CodLoja", SqlDbType.Int).Value = VCodLoja
            ' The connection is created only after all parameters have been built.
            cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Result = cmd.ExecuteScalar
            ' A Result of 0 or less means no identity came back, and the method returns 0 without
            ' reading anything.
            If Result > 0 Then
                ' Reads back the Codigo the INSERT allocated by finding the row through the
                ' identity just returned. The value is put into the SQL text, and the insert's
                ' parameters stay attached to the command but go unused by this query.
                cmd.CommandText = "Select Codigo From Clientes Where IdClientes=" & Result.ToString.Trim
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        ' The column value is converted to the Int64 return type; it is the same
                        ' Codigo that RetornaCliente would later report for this row.
                        Return dr("Codigo")

                    Else
                        Return 0
                    End If
                End Using
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cmd.Connection.State Then cmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the Clientes row whose IdClientes equals Cliente.IDCLIENTES from the object's
    ''' properties, and returns True when a row changed. Every listed column is overwritten,
    ''' including all external-ID columns, so the object must already hold the current values, as
    ''' RetornaCliente arranges before calling it. Otherwise the stored IDs are replaced by whatever
    ''' the object holds. Codigo, CodLoja, Fidelizacao, Fidelizado, Situacao, IdClienteIFood and
    ''' Data are not in the SET list and keep their stored values.
    ''' </summary>
    Public Function AlteraCliente(Cliente As Clientes, ByVal IdClienteIFood As Int64, ByVal IdClienteZENVAFEN As Int64, ByVal IdClienteNeemo As Int64, ByVal IdClienteMelrelio As String, ByVal IdClienteWabiz As String, ByVal IdClienteValvonex As String, ByVal IdClienteUberEats As String, ByVal IdClienteUaiRango As String, ByVal IdClienteDeliveryMuch As String, ByVal IdClienteByFood As String, ByVal IdClientePediZap As String, ByVal IdClienteAnotaAi As String, ByVal IdClienteELREBEX As String, ByVal IdClientePedZap As String, ByVal IdClienteRaapi As String, ByVal IdClienteAiqFome As String, ByVal IdClienteIFoodMerchant As String, ByVal IdClienteGloriaFood As String, Optional ByVal IdClienteMeuCardapio As String = "", Optional ByVal IdClienteAmericanas As String = "", Optional ByVal IdClienteGoomer As String = "", Optional ByVal IdClienteDeliveryDireto As String = "", Optional ByVal IdClienteCardapioWeb As String = "") As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim CliRet As New Clientes
        Try
            cmd.CommandText = "Update Clientes Set NOME=@NOME,ENDER=@ENDER,CIDADE=@CIDADE,ESTADO=@ESTADO,CEP=@CEP,BAIRRO=@BAIRRO,FONE=@FONE,CPF=@CPF,RG=@RG,ENDERENT=@ENDERENT,CELULAR=@CELULAR,EMAIL=@EMAIL,OBSCLI=@OBSCLI,NUMERO=@NUMERO,IdClienteZENVAFEN=@IdClienteZENVAFEN,IdClienteNeemo=@IdClienteNeemo,IdClienteMelrelio=@IdClienteMelrelio,IdClienteWabiz=@IdClienteWabiz,IdClienteValvonex=@IdClienteValvonex,IdClienteUberEats=@IdClienteUberEats,IdClienteUaiRango=@IdClienteUaiRango,IdClienteDeliveryMuch=@IdClienteDeliveryMuch,IdClienteByFood=@IdClienteByFood,IdCliente2RS=@IdCliente2RS,IdClienteAnotaAi=@IdClienteAnotaAi,IdClienteELREBEX=@IdClienteELREBEX,IdClientePedZap=@IdClientePedZap,IdClienteRappi=@IdClienteRappi,IdClienteAiqFome=@IdClienteAiqFome,IdClienteIfoodMerchant=@IdClienteIfoodMerchant,IdClienteGloriaFood=@IdClienteGloriaFood,IdClienteMeuCardapio=@IdClienteMeuCardapio,IdClienteAmericanas=@IdClienteAmericanas,IdClienteGoomer=@IdClienteGoomer,IdClienteDeliveryDireto=@IdClienteDeliveryDireto,IdClienteCardapioWeb=@IdClienteCardapioWeb Where IdClientes=@IdClientes"
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@NOME", SqlDbType.NVarChar).Value = Mid(Cliente.NOME, 1, 100)
            cmd.Parameters.Add("@ENDER", SqlDbType.NVarChar).Value = Mid(Cliente.ENDER, 1, 100)
            cmd.Parameters.Add("@CIDADE", SqlDbType.NVarChar).Value = Mid(Cliente.CIDADE, 1, 60)
            cmd.Parameters.Add("@ESTADO", SqlDbType.NVarChar).Value = Mid(Cliente.ESTADO, 1, 2)
            cmd.Parameters.Add("@CEP", SqlDbType.NVarChar).Value = Mid(Cliente.CEP, 1, 9)
            cmd.Parameters.Add("@BAIRRO", SqlDbType.NVarChar).Value = Mid(Cliente.BAIRRO, 1, 45)
            cmd.Parameters.Add("@FONE", SqlDbType.NVarChar).Value = Mid(Cliente.FONE, 1, 30)
            cmd.Parameters.Add("@CPF", SqlDbType.NVarChar).Value = Mid(Cliente.CPF, 1, 18)
            cmd.Parameters.Add("@RG", SqlDbType.NVarChar).Value = Mid(Cliente.RG, 1, 20)
            cmd.Parameters.Add("@ENDERENT", SqlDbType.NVarChar).Value = Mid(Cliente.ENDERENT, 1, 130)
            cmd.Parameters.Add("@CELULAR", SqlDbType.NVarChar).Value = Mid(Cliente.CELULAR, 1, 30)
            cmd.Parameters.Add("@EMAIL", SqlDbType.NVarChar).Value = Mid(Cliente.EMAIL, 1, 100)
            ' OBSCLI is sent without the length cut applied to the other text columns, as in
            ' InsereCliente.
            cmd.Parameters.Add("@OBSCLI", SqlDbType.NVarChar).Value = Cliente.OBSCLI
            cmd.Parameters.Add("@NUMERO", SqlDbType.NVarChar).Value = Mid(Cliente.NUMERO, 1, 30)
            ' The two numeric IDs are sent straight from the object as BigInt, without the mCint
            ' call that InsereCliente applies.
            cmd.Parameters.Add("@IdClienteZENVAFEN", SqlDbType.BigInt).Value = Cliente.IdClienteZENVAFEN
            cmd.Parameters.Add("@IdClienteNeemo", SqlDbType.BigInt).Value = Cliente.IdClienteNeemo
            cmd.Parameters.Add("@IdClienteMelrelio", SqlDbType.VarChar).Value = Cliente.IdClienteMelrelio
            cmd.Parameters.Add("@IdClienteWabiz", SqlDbType.VarChar).Value = Cliente.IdClienteWabiz
            cmd.Parameters.Add("@IdClienteValvonex", SqlDbType.VarChar).Value = Cliente.IdClienteValvonex
            cmd.Parameters.Add("@IdClienteUberEats", SqlDbType.VarChar).Value = Cliente.IdClienteUberEats
            cmd.Parameters.Add("@IdClienteUaiRango", SqlDbType.VarChar).Value = Cliente.IdClienteUaiRango
            cmd.Parameters.Add("@IdClienteDeliveryMuch", SqlDbType.VarChar).Value = Cliente.IdClienteDeliveryMuch
            cmd.Parameters.Add("@IdClienteByFood", SqlDbType.VarChar).Value = Cliente.IdClienteByFood
            ' Same naming split as in the other methods: the PediZap property feeds the
            ' IdCliente2RS column.
            cmd.Parameters.Add("@IdCliente2RS", SqlDbType.VarChar).Value = Cliente.IdClientePediZap
            cmd.Parameters.Add("@IdClienteAnotaAi", SqlDbType.VarChar).Value = Cliente.IdClienteAnotaAi
            cmd.Parameters.Add("@IdClienteELREBEX", SqlDbType.VarChar).Value = Cliente.IdClienteELREBEX
            cmd.Parameters.Add("@IdClientePedZap", SqlDbType.VarChar).Value = Cliente.IdClientePedZap
            cmd.Parameters.Add("@IdClienteRappi", SqlDbType.VarChar).Value = Cliente.IdClienteRappi
            cmd.Parameters.Add("@IdClienteAiqFome", SqlDbType.VarChar).Value = Cliente.IdClienteAiqFome
            cmd.Parameters.Add("@IdClienteIfoodMerchant", SqlDbType.VarChar).Value = Cliente.IdClienteIFoodMerchant
            cmd.Parameters.Add("@IdClienteGloriaFood", SqlDbType.VarChar).Value = Cliente.IdClienteGloriaFood
            cmd.Parameters.Add("@IdClienteMeuCardapio", SqlDbType.VarChar).Value = Cliente.IdClienteMeuCardapio
            cmd.Parameters.Add("@IdClienteAmericanas", SqlDbType.VarChar).Value = Cliente.IdClienteAmericanas
            cmd.Parameters.Add("@IdClienteGoomer", SqlDbType.VarChar).Value = Cliente.IdClienteGoomer
            cmd.Parameters.Add("@IdClienteDeliveryDireto", SqlDbType.VarChar).Value = Cliente.IdClienteDeliveryDireto
            cmd.Parameters.Add("@IdClienteCardapioWeb", SqlDbType.VarChar).Value = Cliente.IdClienteCardapioWeb
            ' IDCLIENTES is the only key in the WHERE clause. A new object keeps its default of 0,
            ' which the update then uses as the key like any other value.
            cmd.Parameters.Add("@IdClientes", SqlDbType.VarChar).Value = Cliente.IDCLIENTES
            cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            ' True when at least one row was affected; False when no row has that IdClientes.
            If cmd.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cmd.Connection.State Then cmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Internal customer number, allocated by InsereCliente as the table maximum plus one. On an
    ''' object returned by RetornaCliente, 0 means no row matched, and AtualizaTelefoneCliente
    ''' refuses to run with 0.
    ''' </summary>
    Public Property CODIGO As Int64 = 0
    Public Property NOME As String = ""
    Public Property ENDER As String = ""
    Public Property CIDADE As String = ""
    Public Property ESTADO As String = ""
    Public Property CEP As String = ""
    Public Property BAIRRO As String = ""
    Public Property FONE As String = ""
    Public Property CPF As String = ""
    Public Property RG As String = ""
    Public Property Tipo As String = ""
    Public Property ENDERENT As String = ""
    Public Property CELULAR As String = ""
    Public Property EMAIL As String = ""
    Public Property OBSCLI As String = ""
    ''' <summary>
    ''' Read by RetornaCliente and written by InsereCliente; AlteraCliente does not update it.
    ''' </summary>
    Public Property FIDELIZACAO As Double = 0
    ''' <summary>
    ''' The row key AlteraCliente updates by, and the identity value InsereCliente uses to read back
    ''' the new row's Codigo.
    ''' </summary>
    Public Property IDCLIENTES As Int64 = 0
    Public Property NUMERO As String = ""
    ''' <summary>
    ''' Filled when a row is read, but InsereCliente stores VCodLoja instead of this value, and
    ''' AlteraCliente leaves the column unchanged.
    ''' </summary>
    Public Property CODLOJA As Int32 = 0
    ''' <summary>
    ''' InsereCliente stores only the first character of this value and of SITUACAO, and
    ''' AlteraCliente does not update either one.
    ''' </summary>
    Public Property FIDELIZADO As String = ""
    Public Property SITUACAO As String = ""
    ''' <summary>
    ''' IdClienteIFood, IdClienteZENVAFEN and IdClienteNeemo are numeric. A value of 0 means "not given"
    ''' in the lookups and is written as 0 on insert.
    ''' </summary>
    Public Property IdClienteIFood As Int64 = 0
    Public Property IdClienteZENVAFEN As Int64 = 0
    Public Property IdClienteNeemo As Int64 = 0
    Public Property IdClienteMelrelio As String = ""
    Public Property IdClienteWabiz As String = ""
    Public Property IdClienteValvonex As String = ""
    Public Property IdClienteDeliveryDireto As String = ""
    Public Property IdClienteUberEats As String = ""
    Public Property IdClienteUaiRango As String = ""
    Public Property IdClienteDeliveryMuch As String = ""
    Public Property IdClienteByFood As String = ""
    ''' <summary>
    ''' Read from and written to the IdCliente2RS column, not a column of its own name.
    ''' </summary>
    Public Property IdClientePediZap As String = ""
    Public Property IdClienteAnotaAi As String = ""
    Public Property IdClienteELREBEX As String = ""
    Public Property IdClienteIFoodMerchant As String = ""
    Public Property IdClientePedZap As String = ""
    Public Property IdClienteRappi As String = ""
    ''' <summary>
    ''' Filled only by the CPF/telephone fallback of RetornaCliente; no lookup searches by it,
    ''' though InsereCliente and AlteraCliente write it.
    ''' </summary>
    Public Property IdClienteAiqFome As String = ""
    Public Property IdClienteGloriaFood As String = ""
    Public Property IdClienteMeuCardapio As String = ""
    Public Property IdClienteAmericanas As String = ""
    Public Property IdClienteGoomer As String = ""
    ''' <summary>
    ''' Its lookup searches any non-empty value, but the CPF/telephone fallback links it only when
    ''' Val of the input is positive.
    ''' </summary>
    Public Property IdClienteCardapioWeb As String = ""
End Class
