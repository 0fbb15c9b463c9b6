''' <summary>
''' One delivery order from the Entrega table, plus the methods that read and write it. Reference,
''' Complement, Plataforma, TipoDelivery, IsTest, EnviadaFoodyDelivery and UIdFoodDelivery have no
''' default, so they start as Nothing, and the writes pass them through mCstr before using Mid or
''' Trim on them.
''' </summary>
Public Class Entrega
    ''' <summary>
    ''' Only the first character of EMPRESA is stored, because InsereEntrega and InsereEntregaAPI
    ''' both pass it through Mid(…, 1, 1). For example, a value of "12" is stored as "1".
    ''' AlteraEntrega never changes this column.
    ''' </summary>
    Public Property EMPRESA As String = ""
    Public Property NomeLoja As String = ""
    ''' <summary>
    ''' Holds the local sequence number. InsereEntrega computes it as the table maximum plus 1, then
    ''' overwrites this property with the value read back from the stored row. ExpedirEntrega,
    ''' CancelaEntrega, RetornaEntrega and RetornaListaEntrega can all find orders by this number.
    ''' </summary>
    Public Property NUMERO As Long = 0
    ''' <summary>
    ''' CLIENTE is sent unchanged, as a BigInt to SQL Server and as an Int64 to MySQL. Both reads
    ''' convert it back through mCint. CancelaEntrega copies the column into MOVIM as the customer
    ''' on both cancel inserts.
    ''' </summary>
    Public Property CLIENTE As Long = 0
    ''' <summary>
    ''' DATAC has no initializer, so a new Entrega holds the Date default of midnight, 1 January of
    ''' year 1, until a caller or a read sets it. The courier query in RetornaListaEntrega filters
    ''' rows by the stored DataC column.
    ''' </summary>
    Public Property DATAC As Date
    Public Property SUBTOTAL As Double = 0
    Public Property DESCONTO As Double = 0
    Public Property Gorjeta As Double = 0
    ''' <summary>
    ''' DescontoDadoPelaPlataforma counts toward the change only in the ValorTroco formula of
    ''' AlteraEntrega. The InsereEntrega formula leaves it out. The mirror sends this value and
    ''' DescontoDadoPelaLoja as Double, while the other money fields go as Decimal.
    ''' </summary>
    Public Property DescontoDadoPelaPlataforma As Double = 0
    ''' <summary>
    ''' DescontoDadoPelaLoja is stored as given by both inserts and by AlteraEntrega. It takes no
    ''' part in either ValorTroco formula.
    ''' </summary>
    Public Property DescontoDadoPelaLoja As Double = 0
    ''' <summary>
    ''' CancelaEntrega copies the stored Total column into the MOVIM header row as its valor. TOTAL
    ''' is also the amount the change is measured against when ValorTroco is derived.
    ''' </summary>
    Public Property TOTAL As Double = 0
    ''' <summary>
    ''' Only the first 7 characters of FUNCIONARI are stored, on both the SQL Server insert and the
    ''' MySQL insert. AlteraEntrega and the mirror update do not touch this column.
    ''' </summary>
    Public Property FUNCIONARI As String = ""
    ''' <summary>
    ''' Only the first character of BAIXA is inserted. CancelaEntrega writes 'C' into the column.
    ''' RetornaListaEntrega then leaves that row out, and it also leaves out rows whose Baixa is
    ''' NULL.
    ''' </summary>
    Public Property BAIXA As String = ""
    ''' <summary>
    ''' Only the first character of TIPO is stored, on both the SQL Server path and the MySQL path.
    ''' </summary>
    Public Property TIPO As String = ""
    Public Property TARIFA As Double = 0
    ''' <summary>
    ''' ExpedirEntrega writes the courier code into this column. Both reads join the column to
    ''' Vendas.Codigo to fill NomeEntregador and FoneEntregador. The join is a left join, so those
    ''' two fields stay empty when no Vendas row matches.
    ''' </summary>
    Public Property Entregador As Integer = 0
    ''' <summary>
    ''' NomeEntregador and FoneEntregador are filled only from the Vendas join in RetornaEntrega and
    ''' RetornaListaEntrega. None of the write methods here sends them to a table.
    ''' </summary>
    Public Property NomeEntregador As String = ""
    Public Property FoneEntregador As String = ""
    ''' <summary>
    ''' ExpedirEntrega sets Expedido to 'S'. Both inserts keep only its first 2 characters.
    ''' AlteraEntrega leaves it alone, and the mirror update overwrites it.
    ''' </summary>
    Public Property Expedido As String = ""
    ''' <summary>
    ''' The reads fill HORA from the stored Hora column. For rows written by InsereEntrega, that
    ''' column was built from DATAENTREGA at insert time, not from this property.
    ''' </summary>
    Public Property HORA As String = ""
    Public Property TROCO As Double = 0
    ''' <summary>
    ''' InsereEntrega keeps a ValorTroco above 0 as given. AlteraEntrega always recomputes the
    ''' column and ignores this property. The mirror does not store ValorTroco at all.
    ''' </summary>
    Public Property ValorTroco As Double = 0
    ''' <summary>
    ''' Only the first character of FIADO is stored.
    ''' </summary>
    Public Property FIADO As String = ""
    ''' <summary>
    ''' The stored length of FORMA depends on the path: InsereEntrega keeps 100 characters, while
    ''' AlteraEntrega and the mirror keep 60. An update can therefore shorten a form name that the
    ''' insert stored in full.
    ''' </summary>
    Public Property FORMA As String = ""
    ''' <summary>
    ''' The first 100 characters of NOMCLIENTE are stored. AlteraEntrega does not update it, but the
    ''' mirror update does. CancelaEntrega copies the stored value into both MOVIM inserts.
    ''' </summary>
    Public Property NOMCLIENTE As String = ""
    Public Property FONE As String = ""
    ''' <summary>
    ''' The first 100 characters of FoneIFood are stored. On SQL Server, only the IFood and
    ''' IFoodMerchant statements name this column; in the mirror, only the IFood statement does. For
    ''' every other platform the value is dropped, even though its parameter is added.
    ''' </summary>
    Public Property FoneIFood As String = ""
    ''' <summary>
    ''' Endereco is cut to 120 characters on every write path: both inserts, AlteraEntrega and the
    ''' mirror update.
    ''' </summary>
    Public Property Endereco As String = ""
    ''' <summary>
    ''' Only the first 20 characters of Nome are kept on every write path.
    ''' </summary>
    Public Property Nome As String = ""
    ''' <summary>
    ''' IDENTREGA has no initializer, so it is 0 until a read or a caller sets it. InsereEntrega
    ''' returns the new id but does not store it here. FinalizaPedido returns False while it is 0,
    ''' and InsereEntregaAPI needs it set before it can mirror the order.
    ''' </summary>
    Public Property IDENTREGA As Long
    ''' <summary>
    ''' The first 18 characters of cpf are stored on both insert paths. AlteraEntrega does not
    ''' change it.
    ''' </summary>
    Public Property cpf As String = ""
    ''' <summary>
    ''' OBS goes through RetornaLetrasNumeroCaracteres before it is cut to 200 characters and
    ''' trimmed. This happens the same way in both inserts and in AlteraEntrega.
    ''' </summary>
    Public Property OBS As String = ""
    ''' <summary>
    ''' Both inserts store the global VCodLoja and ignore this property. Only the reads fill it,
    ''' from the stored Codloja column.
    ''' </summary>
    Public Property CODLOJA As Integer
    ''' <summary>
    ''' The first 20 characters of CELULAR are stored on every write path.
    ''' </summary>
    Public Property CELULAR As String = ""
    ''' <summary>
    ''' DATAENTREGA has no initializer. Besides being stored as a DateTime, its hour and minute
    ''' produce the HORA that InsereEntrega stores.
    ''' </summary>
    Public Property DATAENTREGA As Date
    ''' <summary>
    ''' CancelaEntrega overwrites FUNCIONAP with the current Operador. The inserts and the mirror
    ''' send it after converting it with mCint.
    ''' </summary>
    Public Property FUNCIONAP As String = ""
    ''' <summary>
    ''' The first 45 characters of BAIRRO are stored on every write path.
    ''' </summary>
    Public Property BAIRRO As String = ""
    ''' <summary>
    ''' Only the mirror stores CEP, and only in its IFood and Neemo insert statements. No SQL Server
    ''' statement here names the column, and neither read fills it.
    ''' </summary>
    Public Property CEP As String = ""
    ''' <summary>
    ''' UF is read from the table by both reads, but no write method in this class sends it.
    ''' </summary>
    Public Property UF As String = ""
    Public Property EMAIL As String = ""
    Public Property OBSCLI As String = ""
    ''' <summary>
    ''' Only the first character of SITUACAOPGTO is stored.
    ''' </summary>
    Public Property SITUACAOPGTO As String = ""
    ''' <summary>
    ''' FORMACARTAO is cut to 120 characters on every write path.
    ''' </summary>
    Public Property FORMACARTAO As String = ""
    ''' <summary>
    ''' IMPRESSO keeps 2 characters on insert. AlteraEntrega always resets the column to 'N',
    ''' whatever this property holds.
    ''' </summary>
    Public Property IMPRESSO As String = ""
    ''' <summary>
    ''' Both inserts keep the first 2 characters of SitCancela.
    ''' </summary>
    Public Property SitCancela As String = ""
    Public Property motivo As String = ""
    Public Property PorcentTaxa As Double = 0
    ''' <summary>
    ''' formacliente is cut to 40 characters on both inserts and on the mirror update.
    ''' </summary>
    Public Property formacliente As String = ""
    ''' <summary>
    ''' NOMEFORMA keeps 100 characters on every write path.
    ''' </summary>
    Public Property NOMEFORMA As String = ""
    ''' <summary>
    ''' Only the first character of RETIRARBALCAO is stored, both on insert and on AlteraEntrega.
    ''' </summary>
    Public Property RETIRARBALCAO As String = ""
    ''' <summary>
    ''' LocalParaRetirar is cut to 30 characters and trimmed. Only the IFood and IFoodMerchant SQL
    ''' Server statements name this column, so other platforms lose it.
    ''' </summary>
    Public Property LocalParaRetirar As String = ""
    ''' <summary>
    ''' IdCartaoTicket is cut to 110 characters on both inserts and on the mirror update.
    ''' </summary>
    Public Property IdCartaoTicket As String = ""
    ''' <summary>
    ''' Cidade is cut to 60 characters on every write path.
    ''' </summary>
    Public Property Cidade As String = ""
    Public Property KM As Double = 0
    ''' <summary>
    ''' InsereEntrega trims TipoPgtoDelivery before taking one character, so leading spaces do not
    ''' use up that character.
    ''' </summary>
    Public Property TipoPgtoDelivery As String = ""
    ''' <summary>
    ''' Stored through its first character only.
    ''' </summary>
    Public Property Aplicacao As String = "I"
    ''' <summary>
    ''' IdClienteIntegracao is sent as IdClienteIFood or IdClienteZENVAFEN after mCint, and only
    ''' when the matching flag is set. Every other platform leaves it out.
    ''' </summary>
    Public Property IdClienteIntegracao As String = ""
    ''' <summary>
    ''' NumeroPedidoDelivery is the platform order number. AlteraEntrega, AlterarCodigoColeta,
    ''' CancelaEntrega and RetornaEntrega look rows up by it. SQL Server stores the first 100
    ''' characters, trimmed, and the mirror stores only what RetornaSomenteNumero returns.
    ''' </summary>
    Public Property NumeroPedidoDelivery As String = ""
    ''' <summary>
    ''' InsereEntrega cuts CodFinalizadoraIFood to 50 characters and trims it, but only the IFood
    ''' and IFoodMerchant statements store it. The mirror sends it with no cut or trim.
    ''' </summary>
    Public Property CodFinalizadoraIFood As String = ""
    ''' <summary>
    ''' Reference and Complement are cut to 150 characters and trimmed on every write path.
    ''' AlteraEntrega overwrites both, and both reads fill them back.
    ''' </summary>
    Public Property Reference As String
    Public Property Complement As String
    ''' <summary>
    ''' Plataforma is cut to 20 characters and TipoDelivery to 40, then both are trimmed. Neither
    ''' read fills these properties back.
    ''' </summary>
    Public Property Plataforma As String
    Public Property TipoDelivery As String
    ''' <summary>
    ''' InsereEntregaAPI takes the test marker from its own IsTest argument, not from this property.
    ''' </summary>
    Public Property IsTest As String
    ''' <summary>
    ''' ObsAdicionalPedido is cut to 200 characters and trimmed on insert and on AlteraEntrega. The
    ''' mirror does not store it.
    ''' </summary>
    Public Property ObsAdicionalPedido As String = ""
    ''' <summary>
    ''' Only RetornaListaEntrega reads LocalizacaoLatLong. It splits the text into Latitude and
    ''' Longitude when those are empty, then clears this property before adding the order to the
    ''' list.
    ''' </summary>
    Public Property LocalizacaoLatLong As String = ""
    ''' <summary>
    ''' InsereEntrega trims Latitude and Longitude without cutting them to a length.
    ''' RetornaListaEntrega can derive them from LocalizacaoLatLong.
    ''' </summary>
    Public Property Latitude As String = ""
    Public Property Longitude As String = ""
    ''' <summary>
    ''' AtualizaEntregaFoodDelivery writes 'S', 'E' or 'F' into this column. Only
    ''' RetornaListaEntrega reads it back.
    ''' </summary>
    Public Property EnviadaFoodyDelivery As String
    ''' <summary>
    ''' UIdFoodDelivery holds either the courier service id or, after a failure, the first 50
    ''' characters of the error message. Both reads fill it.
    ''' </summary>
    Public Property UIdFoodDelivery As String
    ''' <summary>
    ''' DisplayId is stored by every InsereEntrega statement except the IFood one, and it is read
    ''' back only by RetornaEntrega. The mirror does not store it.
    ''' </summary>
    Public Property DisplayId As String = ""
    ''' <summary>
    ''' TaxaBigEntrega has no initializer, but a Double starts at 0. It is passed through mCdec on
    ''' insert and on the mirror, and sent as is by AlteraEntrega.
    ''' </summary>
    Public Property TaxaBigEntrega As Double
    ''' <summary>
    ''' Filled only by RetornaListaEntrega; RetornaEntrega leaves it Nothing.
    ''' </summary>
    Public Property ListaMoventra As List(Of MovEntra)
    Public Property Mesa As String = ""
    ''' <summary>
    ''' InsereEntrega stores CodigoColeta trimmed. AlterarCodigoColeta can fill it afterwards, and
    ''' both reads return it.
    ''' </summary>
    Public Property CodigoColeta As String = ""
    ''' <summary>
    ''' Sets CodigoColeta on every row with this platform order number, for any platform, but only
    ''' where the stored code is blank. Returns True when at least one row changed.
    ''' </summary>
    Function AlterarCodigoColeta(CodigoColeta As String, NumeroPedidoDeliveryOnLine As String) As Boolean
        ' AlterarCodigoColeta runs a single update on its own connection with no transaction. That
        ' update is atomic by itself.
        Dim CMD As New SqlClient.SqlCommand
        Try
            CMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            CMD.Connection.Open()
            ' The trimmed code is compared with the number 0, so SQL Server converts the text to
            ' int. NULL and empty codes become 0 and match; a row holding a nonzero numeric code
            ' is left alone.
            CMD.CommandText = "Update Entrega Set CodigoColeta=@CodigoColeta Where NumeroPedidoDelivery=@NumeroPedidoDelivery And LTrim(RTrim(IsNull(CodigoColeta,'')))=0"
            CMD.Parameters.Clear()
            CMD.Parameters.Add("@CodigoColeta", SqlDbType.VarChar).Value = CodigoColeta
            ' InsereEntrega stores platform numbers trimmed. SQL Server's = ignores trailing
            ' spaces but not leading ones, so a value with leading spaces finds no row here.
            CMD.Parameters.Add("@NumeroPedidoDelivery", SqlDbType.VarChar).Value = NumeroPedidoDeliveryOnLine
            ' The filter is by platform order number only, so rows of different platforms that
            ' share the number all count. The result can therefore be greater than 1.
            Dim RecordsAffected As Integer = CMD.ExecuteNonQuery()
            If RecordsAffected > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception that keeps only the message, so they cannot catch
            ' SqlException from this method.
            Throw New Exception(ex.Message)
        Finally
            ' Finally also runs after each Return above, so the connection is closed on every
            ' path, including after an exception.
            CMD.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Updates an order already stored, found by its platform order number and Delivery letter. The
    ''' first flag that is True picks the letter; with none set it is "I". There are no flags for
    ''' AnotaAi, IFoodMerchant, GloriaFood, MeuCardapio, Americanas, Goomer or CardapioWeb. Returns
    ''' False without writing when no row matches.
    ''' </summary>
    Function AlteraEntrega(XEntrega As Entrega, IFood As Boolean, ZENVAFEN As Boolean, Neemo As Boolean, Melrelio As Boolean, Optional Wabiz As Boolean = False, Optional DeliveryDireto As Boolean = False, Optional Valvonex As Boolean = False, Optional UberEats As Boolean = False, Optional UaiRango As Boolean = False, Optional DeliveryMuch As Boolean = False, Optional ByFood As Boolean = False, Optional PediZap As Boolean = False, Optional Rappi As Boolean = False, Optional ELREBEX As Boolean = False, Optional PedZap As Boolean = False, Optional AiqFome As Boolean = False, Optional PedeAgora As Boolean = False) As Boolean
        ' The command is local to this method. Its connection and transaction are created below
        ' and released only by the Close in Finally.
        Dim CMD As New SqlClient.SqlCommand
        Dim TipoDelivery As String = ""
        Try
            CMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            CMD.Connection.Open()
            ' The transaction covers the lookup and the update, and it is committed only after the
            ' update runs.
            CMD.Transaction = CMD.Connection.BeginTransaction
            ' The letter is chosen in the same relative order InsereEntrega uses for the flags
            ' both methods take. For example, with Wabiz and Rappi both True, the letter is 'W'.
            If IFood = True Then
                TipoDelivery = "I"
            ElseIf ZENVAFEN = True Then
                TipoDelivery = "C"
            ElseIf Neemo = True Then
                TipoDelivery = "N"
            ElseIf Melrelio = True Then
                TipoDelivery = "A"
            ElseIf Wabiz = True Then
                TipoDelivery = "W"
            ElseIf DeliveryDireto = True Then
                TipoDelivery = "D"
            ElseIf Valvonex = True Then
                TipoDelivery = "O"
            ElseIf UberEats = True Then
                TipoDelivery = "U"
            ElseIf UaiRango = True Then
                TipoDelivery = "R"
            ElseIf DeliveryMuch = True Then
                TipoDelivery = "M"
            ElseIf ByFood = True Then
                TipoDelivery = "B"
            ElseIf PediZap = True Then
                TipoDelivery = "Z"
            ElseIf Rappi = True Then
                TipoDelivery = "X"
            ElseIf ELREBEX = True Then
                TipoDelivery = "Q"
            ElseIf PedZap = True Then
                TipoDelivery = "L"
            ElseIf AiqFome = True Then
                TipoDelivery = "F"
            ElseIf PedeAgora = True Then
                TipoDelivery = "G"
            Else
                TipoDelivery = "I"
            End If
            ' The letter comes only from the fixed choices above, and it must be the same letter
            ' InsereEntrega stored in Delivery for that platform.
            CMD.CommandText = "Select * From Entrega Where NumeroPedidoDelivery=@NumeroPedidoDelivery And Delivery='" & TipoDelivery & "'"
            CMD.Parameters.Clear()
            CMD.Parameters.Add("@NumeroPedidoDelivery", SqlDbType.VarChar).Value = XEntrega.NumeroPedidoDelivery
            ' This reader only tests whether the row exists. It is closed before the update
            ' because a connection without MARS cannot run a second command while a reader is
            ' open.
            Using dr As SqlClient.SqlDataReader = CMD.ExecuteReader
                If dr.HasRows Then
                    dr.Close()
                    ' Customer, dates, NUMERO, platform and status columns are not touched. Every
                    ' update sets Impresso back to 'N'.
                    CMD.CommandText = "Set DateFormat DMY Update Entrega Set SUBTOTAL=@SUBTOTAL,DESCONTO=@DESCONTO,DescontoDadoPelaPlataforma=@DescontoDadoPelaPlataforma,TOTAL=@TOTAL,TARIFA=@TARIFA,TROCO=@TROCO,FORMA=@FORMA," &
                                      "FONE=@FONE,Endereco=@Endereco,Nome=@Nome,OBS=@OBS,CELULAR=@CELULAR,BAIRRO=@BAIRRO,OBSCLI=@OBSCLI,FORMACARTAO=@FORMACARTAO," &
                                      "NOMEFORMA=@NOMEFORMA,ValorTroco=@ValorTroco,ObsAdicionalPedido=@ObsAdicionalPedido,DescontoDadoPelaLoja=@DescontoDadoPelaLoja," &
                                      "RETIRARBALCAO=@RETIRARBALCAO,Cidade=@Cidade,KM=@KM,Reference=@Reference,Complement=@Complement,Impresso='N',TaxaBigEntrega=@TaxaBigEntrega Where NumeroPedidoDelivery=@NumeroPedidoDelivery And Delivery='" & TipoDelivery & "'"
                    ' The lookup parameter is cleared here and re-added below together with the
                    ' update's other values.
                    CMD.Parameters.Clear()
                    With CMD.Parameters
                        .Add("@NumeroPedidoDelivery", SqlDbType.VarChar).Value = XEntrega.NumeroPedidoDelivery
                        .Add("@SUBTOTAL", SqlDbType.Decimal).Value = XEntrega.SUBTOTAL
                        .Add("@DESCONTO", SqlDbType.Decimal).Value = XEntrega.DESCONTO
                        .Add("@DescontoDadoPelaPlataforma", SqlDbType.Decimal).Value = XEntrega.DescontoDadoPelaPlataforma
                        .Add("@DescontoDadoPelaLoja", SqlDbType.Decimal).Value = XEntrega.DescontoDadoPelaLoja
                        .Add("@TOTAL", SqlDbType.Decimal).Value = XEntrega.TOTAL
                        .Add("@TARIFA", SqlDbType.Decimal).Value = XEntrega.TARIFA
                        .Add("@TROCO", SqlDbType.Decimal).Value = XEntrega.TROCO
                        ' Text fields are cut with Mid to the sizes this update uses. Mid returns
                        ' the whole string when it is shorter. For example, a 70-character FORMA
                        ' keeps its first 60 characters.
                        .Add("@FORMA", SqlDbType.NVarChar).Value = Mid(XEntrega.FORMA, 1, 60)
                        ' Keeps the first 13 characters, while InsereEntrega removes spaces and
                        ' keeps the last 13, so the same phone can be stored differently after an
                        ' update.
                        .Add("@FONE", SqlDbType.NVarChar).Value = Mid(XEntrega.FONE, 1, 13)
                        .Add("@Endereco", SqlDbType.NVarChar).Value = Mid(XEntrega.Endereco, 1, 120)
                        .Add("@Nome", SqlDbType.NVarChar).Value = Mid(XEntrega.Nome, 1, 20)
                        ' OBS goes through the same helper as on insert. Unlike InsereEntrega, the
                        ' result is not wrapped in mCstr before Mid.
                        Dim XSTR As String = RetornaLetrasNumeroCaracteres(XEntrega.OBS)
                        .Add("@OBS", SqlDbType.NVarChar).Value = Mid(XSTR, 1, 200).Trim
                        .Add("@CELULAR", SqlDbType.NVarChar).Value = Mid(XEntrega.CELULAR, 1, 20)
                        .Add("@BAIRRO", SqlDbType.NVarChar).Value = Mid(XEntrega.BAIRRO, 1, 45)
                        .Add("@OBSCLI", SqlDbType.NVarChar).Value = Mid(XEntrega.OBSCLI, 1, 80)
                        .Add("@FORMACARTAO", SqlDbType.NVarChar).Value = Mid(XEntrega.FORMACARTAO, 1, 120)
                        .Add("@NOMEFORMA", SqlDbType.NVarChar).Value = Mid(XEntrega.NOMEFORMA, 1, 100)
                        ' Only the first character of RETIRARBALCAO is sent, as a Char parameter.
                        .Add("@RETIRARBALCAO", SqlDbType.Char).Value = Mid(XEntrega.RETIRARBALCAO, 1, 1)
                        .Add("@Cidade", SqlDbType.NVarChar).Value = Mid(XEntrega.Cidade, 1, 60)
                        .Add("@KM", SqlDbType.Decimal).Value = XEntrega.KM
                        ' Reference and Complement have no default, so they go through mCstr
                        ' before Mid and Trim are applied.
                        .Add("@Reference", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Reference), 1, 150).Trim
                        .Add("@Complement", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Complement), 1, 150).Trim
                        .Add("@ObsAdicionalPedido", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.ObsAdicionalPedido), 1, 200).Trim
                        ' ValorTroco = TROCO + DescontoDadoPelaPlataforma − TOTAL when that is
                        ' above TOTAL, otherwise 0. Example: 100 + 10 − 85 = 25; 50 + 0 − 85 gives
                        ' 0.
                        If XEntrega.TROCO + XEntrega.DescontoDadoPelaPlataforma > XEntrega.TOTAL Then
                            .Add("@ValorTroco", SqlDbType.Decimal).Value = Math.Abs(XEntrega.TROCO + XEntrega.DescontoDadoPelaPlataforma - XEntrega.TOTAL)
                        Else
                            .Add("@ValorTroco", SqlDbType.Decimal).Value = 0
                        End If
                        ' TaxaBigEntrega is sent as is, without the mCdec conversion that
                        ' InsereEntrega applies.
                        .Add("@TaxaBigEntrega", SqlDbType.Decimal).Value = XEntrega.TaxaBigEntrega
                    End With
                    ' The Where clause can match more than one row with this number and letter.
                    ' Each matching row is updated, and the count reflects all of them.
                    Dim RecordsAffected As Integer = CMD.ExecuteNonQuery()
                    ' Commits before the row count is checked. A zero count still commits an
                    ' update that changed nothing.
                    CMD.Transaction.Commit()
                    If RecordsAffected > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' On this path the transaction is neither committed nor rolled back; closing
                    ' the connection in Finally ends it.
                    dr.Close()
                    Return False
                End If
            End Using
        Catch ex As SqlClient.SqlException
            ' Both Catch blocks rethrow only the message. Nothing is rolled back explicitly;
            ' closing the connection in Finally ends the uncommitted transaction.
            Throw New Exception(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            CMD.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Sets PedidoFinalizado to 'S' for the row with XEntrega.IDENTREGA. With an id of 0 or less it
    ''' returns False without querying. A caller's open command runs the update on its own
    ''' connection and transaction. A missing or closed one gets a new connection that is closed in
    ''' Finally.
    ''' </summary>
    Function FinalizaPedido(XEntrega As Entrega, Optional cmd As SqlClient.SqlCommand = Nothing) As Boolean
        ' Aberto records whether this method opened the connection, so Finally closes only a
        ' connection this method owns.
        Dim Aberto As Boolean = False
        Dim AbrirConexao As Boolean = False
        Try
            ' cmd is passed ByVal, so replacing it here does not reach the caller. A command
            ' passed by the caller is used directly, and its CommandText and Parameters are
            ' overwritten.
            If cmd Is Nothing Then
                cmd = New SqlClient.SqlCommand
                AbrirConexao = True
            ElseIf cmd.Connection.State <> ConnectionState.Open Then
                AbrirConexao = True
            End If
            If AbrirConexao Then
                cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                Aberto = True
            End If
            If XEntrega.IDENTREGA > 0 Then
                ' No transaction is begun here. When a caller's command already carries one, the
                ' update runs inside it and stays uncommitted until the caller commits.
                cmd.CommandText = "Update Entrega Set PedidoFinalizado='S' Where IdEntrega=@IdEntrega"
                cmd.Parameters.Clear()
                ' IDENTREGA is a Long but is sent as an Int parameter to match the IdEntrega
                ' column.
                cmd.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = XEntrega.IDENTREGA
                Dim RecordsAffected As Integer = cmd.ExecuteNonQuery()
                If RecordsAffected > 0 Then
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
            If Aberto Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Inserts one order and its items. It returns the new IdEntrega, or 0 when nothing was kept,
    ''' and sets the ByRef Numero to the local sequence number stored. It opens, and owns, a
    ''' connection and a transaction only when cmd is missing or closed. With an open cmd from the
    ''' caller, the work joins whatever transaction that cmd carries, and commit or rollback is left
    ''' to the caller.
    ''' </summary>
    Function InsereEntrega(XEntrega As Entrega, ByRef Numero As Long, TMoventra As List(Of MovEntra), IntegracaoManual As Boolean, IFood As Boolean, ZENVAFEN As Boolean, Neemo As Boolean, Melrelio As Boolean, Optional cmd As SqlClient.SqlCommand = Nothing, Optional Wabiz As Boolean = False, Optional DeliveryDireto As Boolean = False, Optional Valvonex As Boolean = False, Optional UberEats As Boolean = False, Optional UaiRango As Boolean = False, Optional DeliveryMuch As Boolean = False, Optional ByFood As Boolean = False, Optional PediZap As Boolean = False, Optional AnotaAi As Boolean = False, Optional Rappi As Boolean = False, Optional ELREBEX As Boolean = False, Optional PedZap As Boolean = False, Optional CalcularPrecoMaior As Boolean = True, Optional AiqFome As Boolean = False, Optional PedeAgora As Boolean = False, Optional IFoodMerchant As Boolean = False, Optional GloriaFood As Boolean = False, Optional MeuCardapio As Boolean = False, Optional Americanas As Boolean = False, Optional Goomer As Boolean = False, Optional CardapioWeb As Boolean = False) As Long
        ' Aberto and AbrirConexao follow the same pattern as in FinalizaPedido. Here, owning the
        ' connection also means owning the transaction begun on it.
        Dim Aberto As Boolean = False
        Dim AbrirConexao As Boolean = False
        ' XNumero is the new local number. It is computed before the insert and sent as @NUMERO.
        Dim XNumero As Long = 0
        Try
            If cmd Is Nothing Then
                cmd = New SqlClient.SqlCommand
                AbrirConexao = True
            ElseIf cmd.Connection.State <> ConnectionState.Open Then
                AbrirConexao = True
            End If
            If AbrirConexao Then
                cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                ' This transaction covers numbering, the header insert, the item inserts and the
                ' print step. Aberto marks it as owned by this method.
                cmd.Transaction = cmd.Connection.BeginTransaction
                Aberto = True
            End If
            ' NUMERO is the current maximum plus 1, or 1 when the table is empty. Example: highest
            ' Numero 1520 gives 1521.
            cmd.CommandText = "Select Top 1 Numero From Entrega"
            ' The first reader only tests whether the table has any row. It is closed before the
            ' Max query runs on the same connection.
            Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                If dr.HasRows Then
                    dr.Close()
                    ' Max over IsNull(Numero,0) counts NULL numbers as 0. An aggregate without
                    ' Group By always returns exactly one row.
                    cmd.CommandText = "Select Max(IsNull(Numero,0)) AS Numero From Entrega"
                    Using dr1 As SqlClient.SqlDataReader = cmd.ExecuteReader
                        If dr1.HasRows Then
                            dr1.Read()
                            XNumero = mCint(dr1.Item("Numero"), 0) + 1
                        Else
                            XNumero = 1
                        End If
                        dr1.Close()
                    End Using
                Else
                    XNumero = 1
                End If
                dr.Close()
            End Using
            ' Delivery letters written by the statements below, in the order tested: IFood and
            ' IFoodMerchant 'I', ZENVAFEN 'C', Neemo 'N', Melrelio 'A', Wabiz 'W', DeliveryDireto 'D',
            ' Valvonex 'O', UberEats 'U', UaiRango 'R', DeliveryMuch 'M', ByFood 'B', PediZap 'Z',
            ' AnotaAi 'T', Rappi 'X', ELREBEX 'Q', PedZap 'L', AiqFome 'F', PedeAgora 'G',
            ' GloriaFood 'K', MeuCardapio 'J', Americanas 'Y', Goomer 'V', CardapioWeb '0'.
            ' AlteraEntrega and CancelaEntrega search by these letters. Every statement stores
            ' Fase '0' and ends with Select Scope_Identity(), so ExecuteScalar returns the new
            ' IdEntrega.
            If IFood Then
                ' Only this statement stores IdClienteIFood, and only this one and the
                ' IFoodMerchant one store NomeLojaPlataforma. The IFood statement does not store
                ' DisplayId.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,IdClienteIFood," &
                                  "Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,FoneIFood,CodFinalizadoraIFood,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma," &
                                  "LocalParaRetirar,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,NomeLojaPlataforma,CodigoColeta)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@IdClienteIFood,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'I',@FoneIFood,@CodFinalizadoraIFood,@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@LocalParaRetirar,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@NomeLojaPlataforma,@CodigoColeta); Select Scope_Identity()"
            ElseIf IFoodMerchant Then
                ' IFoodMerchant uses the same 'I' letter as IFood. AlteraEntrega and
                ' CancelaEntrega have no IFoodMerchant flag, so they reach these rows through
                ' their IFood flag.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,FoneIFood,CodFinalizadoraIFood,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,LocalParaRetirar,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,DisplayId,TaxaBigEntrega,NomeLojaPlataforma,CodigoColeta)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'I',@FoneIFood,@CodFinalizadoraIFood,@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@LocalParaRetirar,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@DisplayId,@TaxaBigEntrega,@NomeLojaPlataforma,@CodigoColeta); Select Scope_Identity()"
            ElseIf ZENVAFEN Then
                ' Only this statement stores IdClienteZENVAFEN. Its parameter is added only when ZENVAFEN is
                ' True, so a client id column added to another statement needs its own parameter
                ' added.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,IdClienteZENVAFEN,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@IdClienteZENVAFEN,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'C',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Neemo Then
                ' From Neemo onward, the statements differ only in the Delivery letter. None of
                ' them stores FoneIFood, CodFinalizadoraIFood, LocalParaRetirar or
                ' NomeLojaPlataforma, so those values are lost for these platforms even though
                ' their parameters are added.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'N',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Melrelio Then
                ' Melrelio rows get the letter that AlteraEntrega and CancelaEntrega also use for
                ' their Melrelio flag. The three methods must keep this letter in step.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'A',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Wabiz = True Then
                ' From here on, some branches test the flag with = True and some test the bare
                ' Boolean. The two forms behave the same.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'W',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf DeliveryDireto = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'D',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Valvonex = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'O',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf UberEats = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'U',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf UaiRango = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'R',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf DeliveryMuch = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'M',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf ByFood = True Then
                ' ByFood sits right after DeliveryMuch here and in AlteraEntrega. The order only
                ' matters when more than one flag is True.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'B',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf PediZap = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'Z',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf AnotaAi Then
                ' AnotaAi has no flag in AlteraEntrega. Its rows can be cancelled through
                ' CancelaEntrega's AnotaAi flag but cannot be updated by AlteraEntrega.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'T',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Rappi = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'X',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf ELREBEX = True Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'Q',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf PedZap Then
                ' PedZap and PediZap are separate flags with separate letters. A row inserted
                ' under one flag is not found by a lookup that uses the other.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'L',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf AiqFome Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'F',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf PedeAgora Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'G',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf GloriaFood Then
                ' GloriaFood, MeuCardapio, Americanas, Goomer and CardapioWeb have flags in
                ' CancelaEntrega but not in AlteraEntrega. Their orders can be cancelled but not
                ' updated through AlteraEntrega.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'K',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf MeuCardapio Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'J',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Americanas Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'Y',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf Goomer Then
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'V',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            ElseIf CardapioWeb Then
                ' The Delivery value for this platform is the digit '0'. The same statement also
                ' writes '0' into Fase, which is a separate column.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,IntegracaoManual,ObsAdicionalPedido,Latitude,Longitude,TipoPagto,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'0',@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,@IntegracaoManual,@ObsAdicionalPedido,@Latitude,@Longitude,@TipoPagto,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            Else
                ' With no platform flag set, the row is stored without NumeroPedidoDelivery,
                ' Delivery, IntegracaoManual, ObsAdicionalPedido, Latitude, Longitude,
                ' LocalParaRetirar or TipoPagto. The parameters for those columns are still added
                ' below; SQL Server accepts declared parameters that the text never uses.
                cmd.CommandText = "Set DateFormat DMY Insert Into Entrega(EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                  "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI," &
                                  "SITUACAOPGTO,FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado,Reference,Complement,TipoPgtoDelivery,TipoDelivery,Plataforma,ValorTroco,Fase,TaxaBigEntrega,CodigoColeta,DisplayId)  Values (@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO,@DescontoDadoPelaPlataforma," &
                                  "@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf,@OBS,@CODLOJA,@CELULAR," &
                                  "@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket," &
                                  "@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@Reference,@Complement,@TipoPgtoDelivery,@TipoDelivery,@Plataforma,@ValorTroco,'0',@TaxaBigEntrega,@CodigoColeta,@DisplayId); Select Scope_Identity()"
            End If
            ' The parameters are cleared and rebuilt after the statement is chosen. Most are added
            ' for every statement, whether or not its text names them.
            cmd.Parameters.Clear()
            With cmd.Parameters
                ' EMPRESA is sent as a Char parameter, keeping one character.
                .Add("@EMPRESA", SqlDbType.Char).Value = Mid(XEntrega.EMPRESA, 1, 1)
                ' @NUMERO takes the XNumero computed above, not XEntrega.NUMERO. Any number the
                ' caller placed on the object is ignored.
                .Add("@NUMERO", SqlDbType.BigInt).Value = XNumero
                .Add("@CLIENTE", SqlDbType.BigInt).Value = XEntrega.CLIENTE
                ' DATAC is typed as DateTime, so it travels as a date value. The SET DATEFORMAT
                ' DMY at the head of the text only affects date text parsed inside the batch.
                .Add("@DATAC", SqlDbType.DateTime).Value = XEntrega.DATAC
                .Add("@SUBTOTAL", SqlDbType.Decimal).Value = XEntrega.SUBTOTAL
                .Add("@DESCONTO", SqlDbType.Decimal).Value = XEntrega.DESCONTO
                .Add("@DescontoDadoPelaPlataforma", SqlDbType.Decimal).Value = XEntrega.DescontoDadoPelaPlataforma
                .Add("@DescontoDadoPelaLoja", SqlDbType.Decimal).Value = XEntrega.DescontoDadoPelaLoja
                .Add("@TOTAL", SqlDbType.Decimal).Value = XEntrega.TOTAL
                ' FUNCIONARI keeps 7 characters.
                .Add("@FUNCIONARI", SqlDbType.NVarChar).Value = Mid(XEntrega.FUNCIONARI, 1, 7)
                .Add("@BAIXA", SqlDbType.NVarChar).Value = Mid(XEntrega.BAIXA, 1, 1)
                .Add("@TIPO", SqlDbType.NVarChar).Value = Mid(XEntrega.TIPO, 1, 1)
                .Add("@TARIFA", SqlDbType.Decimal).Value = XEntrega.TARIFA
                ' HORA is built from the hour and minute of DATAENTREGA. The HORA property is not
                ' used on this path.
                .Add("@HORA", SqlDbType.NVarChar).Value = ColocaZero(XEntrega.DATAENTREGA.Hour, 2) & ":" & ColocaZero(XEntrega.DATAENTREGA.Minute, 2)
                ' A ValorTroco above 0 is kept as given. Otherwise it is TROCO − TOTAL when TROCO
                ' is larger, with no platform discount, unlike AlteraEntrega. Example: TROCO 100,
                ' TOTAL 85 gives 15; TROCO 50 gives 0.
                If XEntrega.ValorTroco > 0 Then
                    .Add("@ValorTroco", SqlDbType.Decimal).Value = XEntrega.ValorTroco
                ElseIf XEntrega.TROCO > XEntrega.TOTAL Then
                    .Add("@ValorTroco", SqlDbType.Decimal).Value = Math.Abs(XEntrega.TROCO - XEntrega.TOTAL)
                Else
                    .Add("@ValorTroco", SqlDbType.Decimal).Value = 0
                End If
                .Add("@TROCO", SqlDbType.Decimal).Value = XEntrega.TROCO
                .Add("@FIADO", SqlDbType.NVarChar).Value = Mid(XEntrega.FIADO, 1, 1)
                .Add("@FORMA", SqlDbType.NVarChar).Value = Mid(XEntrega.FORMA, 1, 100)
                .Add("@NOMCLIENTE", SqlDbType.NVarChar).Value = Mid(XEntrega.NOMCLIENTE, 1, 100)
                ' Keeps the rightmost 13 characters, so a longer number loses its leading
                ' characters. AlteraEntrega keeps the first 13 instead.
                .Add("@FONE", SqlDbType.NVarChar).Value = Right(RetornaSemEspaco(XEntrega.FONE.Trim), 13)
                .Add("@FoneIFood", SqlDbType.NVarChar).Value = Mid(XEntrega.FoneIFood, 1, 100)
                .Add("@Endereco", SqlDbType.NVarChar).Value = Mid(XEntrega.Endereco, 1, 120)
                .Add("@Nome", SqlDbType.NVarChar).Value = Mid(XEntrega.Nome, 1, 20)
                ' cpf keeps 18 characters.
                .Add("@cpf", SqlDbType.NVarChar).Value = Mid(XEntrega.cpf, 1, 18)
                Dim XSTR As String = RetornaLetrasNumeroCaracteres(XEntrega.OBS)
                ' Here the helper's result is wrapped in mCstr before Mid and Trim.
                .Add("@OBS", SqlDbType.NVarChar).Value = Mid(mCstr(XSTR), 1, 200).Trim
                .Add("@CELULAR", SqlDbType.NVarChar).Value = Mid(XEntrega.CELULAR, 1, 20)
                .Add("@DATAENTREGA", SqlDbType.DateTime).Value = XEntrega.DATAENTREGA
                ' FUNCIONAP is converted to a number here, though the column is sent as NVarChar.
                .Add("@FUNCIONAP", SqlDbType.NVarChar).Value = mCint(XEntrega.FUNCIONAP, 0)
                .Add("@BAIRRO", SqlDbType.NVarChar).Value = Mid(XEntrega.BAIRRO, 1, 45)
                .Add("@OBSCLI", SqlDbType.NVarChar).Value = Mid(XEntrega.OBSCLI, 1, 80)
                .Add("@SITUACAOPGTO", SqlDbType.NVarChar).Value = Mid(XEntrega.SITUACAOPGTO, 1, 1)
                .Add("@FORMACARTAO", SqlDbType.NVarChar).Value = Mid(XEntrega.FORMACARTAO, 1, 120)
                ' IMPRESSO keeps 2 characters and is sent as Char. AlteraEntrega later resets this
                ' column to 'N'.
                .Add("@IMPRESSO", SqlDbType.Char).Value = Mid(XEntrega.IMPRESSO, 1, 2)
                .Add("@SitCancela", SqlDbType.NVarChar).Value = Mid(XEntrega.SitCancela, 1, 2)
                .Add("@motivo", SqlDbType.NVarChar).Value = Mid(XEntrega.motivo, 1, 100)
                .Add("@PorcentTaxa", SqlDbType.Decimal).Value = XEntrega.PorcentTaxa
                .Add("@formacliente", SqlDbType.NVarChar).Value = Mid(XEntrega.formacliente, 1, 40)
                .Add("@NOMEFORMA", SqlDbType.NVarChar).Value = Mid(XEntrega.NOMEFORMA, 1, 100)
                .Add("@RETIRARBALCAO", SqlDbType.Char).Value = Mid(XEntrega.RETIRARBALCAO, 1, 1)
                .Add("@IdCartaoTicket", SqlDbType.NVarChar).Value = Mid(XEntrega.IdCartaoTicket, 1, 110)
                .Add("@Cidade", SqlDbType.NVarChar).Value = Mid(XEntrega.Cidade, 1, 60)
                .Add("@KM", SqlDbType.Decimal).Value = XEntrega.KM
                ' Aplicacao defaults to "I" on the class, so an order that never sets it stores
                ' that character.
                .Add("@Aplicacao", SqlDbType.Char).Value = Mid(XEntrega.Aplicacao, 1, 1)
                ' IIf returns Object here. The column gets 'S' for a manual integration and 'N'
                ' otherwise, for every platform, though the statement for no flag does not store
                ' it.
                .Add("@IntegracaoManual", SqlDbType.Char).Value = IIf(IntegracaoManual = True, "S", "N")
                ' Added only for the platforms whose statement names these columns. See the IFood
                ' and ZENVAFEN statements above.
                If IFood Then .Add("@IdClienteIFood", SqlDbType.BigInt).Value = mCint(XEntrega.IdClienteIntegracao, 0)
                If ZENVAFEN Then .Add("@IdClienteZENVAFEN", SqlDbType.BigInt).Value = mCint(XEntrega.IdClienteIntegracao, 0)
                ' CODLOJA comes from the global VCodLoja, not from XEntrega.CODLOJA.
                .Add("@CODLOJA", SqlDbType.Int).Value = VCodLoja
                ' Entregador is stored as given. ExpedirEntrega replaces it later with the courier
                ' chosen at dispatch.
                .Add("@Entregador", SqlDbType.Int).Value = XEntrega.Entregador
                .Add("@Expedido", SqlDbType.Char).Value = Mid(XEntrega.Expedido, 1, 2)
                ' Only automatic IFood orders start unfinished ('N'). Manual IFood orders,
                ' IFoodMerchant and every other platform start finished ('S'). RetornaListaEntrega
                ' skips 'N' rows until FinalizaPedido sets 'S'.
                If IFood = True And IntegracaoManual = False Then
                    .Add("@PedidoFinalizado", SqlDbType.Char).Value = "N"
                Else
                    .Add("@PedidoFinalizado", SqlDbType.Char).Value = "S"
                End If
                ' The platform number is cut to 100 characters, then trimmed. AlteraEntrega,
                ' AlterarCodigoColeta and CancelaEntrega compare their argument against this
                ' stored form.
                .Add("@NumeroPedidoDelivery", SqlDbType.VarChar).Value = Mid(XEntrega.NumeroPedidoDelivery, 1, 100).Trim
                .Add("@CodFinalizadoraIFood", SqlDbType.VarChar).Value = Mid(XEntrega.CodFinalizadoraIFood, 1, 50).Trim
                .Add("@Reference", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Reference), 1, 150).Trim
                .Add("@Complement", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Complement), 1, 150).Trim
                ' Trim runs before Mid here, so leading spaces do not take the single character.
                ' For example, " D" is stored as "D".
                .Add("@TipoPgtoDelivery", SqlDbType.Char).Value = Mid(mCstr(XEntrega.TipoPgtoDelivery).Trim(), 1, 1)
                ' Plataforma is declared Char but cut to 20 characters, then trimmed.
                .Add("@Plataforma", SqlDbType.Char).Value = Mid(mCstr(XEntrega.Plataforma), 1, 20).Trim
                ' TipoDelivery is cut to 40 characters, then trimmed.
                .Add("@TipoDelivery", SqlDbType.Char).Value = Mid(mCstr(XEntrega.TipoDelivery), 1, 40).Trim()
                .Add("@LocalParaRetirar", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.LocalParaRetirar), 1, 30).Trim
                .Add("@ObsAdicionalPedido", SqlDbType.VarChar).Value = Mid(mCstr(XEntrega.ObsAdicionalPedido), 1, 200).Trim
                ' Latitude and Longitude are trimmed but not cut to a length.
                .Add("@Latitude", SqlDbType.VarChar).Value = mCstr(XEntrega.Latitude).Trim
                .Add("@Longitude", SqlDbType.VarChar).Value = mCstr(XEntrega.Longitude).Trim
                ' TipoPagto is always stored empty on this path.
                .Add("@TipoPagto", SqlDbType.Char).Value = ""
                ' DisplayId is added for every statement, but the IFood statement never uses it.
                .Add("@DisplayId", SqlDbType.VarChar).Value = mCstr(XEntrega.DisplayId).Trim
                ' TaxaBigEntrega goes through mCdec before being sent as Decimal.
                .Add("@TaxaBigEntrega", SqlDbType.Decimal).Value = mCdec(XEntrega.TaxaBigEntrega)
                .Add("@NomeLojaPlataforma", SqlDbType.VarChar).Value = mCstr(XEntrega.NomeLoja)
                .Add("@CodigoColeta", SqlDbType.VarChar).Value = mCstr(XEntrega.CodigoColeta).Trim
            End With
            ' A result of 0 or less means no row was created. The method then rolls back its own
            ' transaction, if it owns one, and returns 0.
            Dim IdEntrega As Integer = cmd.ExecuteScalar
            ' The Insert returns no result set, so ExecuteScalar reads the single value from
            ' Select Scope_Identity(). That value is the identity created in this batch's own
            ' scope, and it is converted to Integer here.
            If IdEntrega > 0 Then
                ' Numero is read back from the stored row, and that value is what the ByRef Numero
                ' and XEntrega.NUMERO receive.
                cmd.CommandText = "Select Numero From Entrega Where IdEntrega=" & IdEntrega
                ' The command still carries all the insert parameters, which this Select does not
                ' use. IdEntrega is an Integer, so only digits are pasted into the text.
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        Numero = mCint(dr.Item("Numero"), 0)
                        dr.Close()
                        ' XEntrega.NUMERO is updated, but XEntrega.IDENTREGA is not. Callers get
                        ' the id from the return value.
                        XEntrega.NUMERO = Numero
                        Dim i As Integer = 0
                        Dim Y As Integer = 0
                        ' Only items whose quantity lies strictly between 0 and 1 and whose MAIOR
                        ' is "S" are repriced. Within each INDICEAGRU group, every such item gets
                        ' the highest VALOR in the group. Example: two items in group "3" with
                        ' QUANT 0.5 and VALOR 40 and 50 both end with VALOR and VALORREAL 50.
                        Dim ListaMaior As List(Of MovEntra) = TMoventra.Where(Function(x) x.QUANT > 0 And x.QUANT < 1 And x.MAIOR = "S").ToList
                        ' CalcularPrecoMaior defaults to True, so callers that omit it get the
                        ' repricing. Passing False leaves every item with its own VALOR.
                        If ListaMaior.Count > 0 And CalcularPrecoMaior = True Then
                            ' IndiceAgru starts empty. An item whose INDICEAGRU is empty does not
                            ' open a group unless a different group has been handled before it.
                            Dim IndiceAgru As String = ""
                            For i = 0 To ListaMaior.Count - 1
                                ' A group is handled when INDICEAGRU differs from the previous
                                ' entry. A group that appears again later in the list is
                                ' recalculated and gets the same maximum, so the result does not
                                ' depend on the order of the items.
                                If IndiceAgru <> ListaMaior(i).INDICEAGRU Then
                                    IndiceAgru = ListaMaior(i).INDICEAGRU
                                    ' This collects every qualifying item of the current group
                                    ' from the whole ListaMaior, not only the run of consecutive
                                    ' items.
                                    Dim ListaMaior2 As List(Of MovEntra) = ListaMaior.Where(Function(z) z.INDICEAGRU = IndiceAgru).ToList
                                    ' If no item in the group has a VALOR above 0, ValorMaior is
                                    ' 0, and the loop below sets those items' VALOR and VALORREAL
                                    ' to 0.
                                    Dim ValorMaior As Double = CalculaValorMaior(ListaMaior2)
                                    ' Writes into the caller's MovEntra objects, so TMoventra
                                    ' carries the repriced values after the call, even if the
                                    ' insert later rolls back.
                                    For Y = 0 To TMoventra.Count - 1
                                        ' The test repeats the ListaMaior filter, so only items
                                        ' that qualified are repriced. Other items in the same
                                        ' group keep their values.
                                        If TMoventra(Y).INDICEAGRU = IndiceAgru And TMoventra(Y).MAIOR = "S" And TMoventra(Y).QUANT > 0 And TMoventra(Y).QUANT < 1 Then
                                            TMoventra(Y).VALOR = ValorMaior
                                            TMoventra(Y).VALORREAL = ValorMaior
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        ' This list starts empty. With the merge option off, it is replaced by
                        ' TMoventra itself.
                        Dim ListaMoventraSelecionada As New List(Of MovEntra)
                        ' When the global option is on, items with the same PRODUTO, trimmed OBS,
                        ' VALOR and trimmed DESCRITIVO are merged into the first one seen, and
                        ' their QUANT values are added together. Example: two lines of product 12
                        ' at 30.00 with equal OBS become one line with QUANT 2. Items priced below
                        ' 1 are never merged.
                        If AgruparItensIntegracaoMesmoCodigoValorObsDescritivo = True Then
                            For Each ItemMov As MovEntra In TMoventra
                                Dim I1 As Integer = ListaMoventraSelecionada.FindIndex(Function(x) mCint(x.PRODUTO, 0) = mCint(ItemMov.PRODUTO, 0) And mCstr(x.OBS).Trim = mCstr(ItemMov.OBS).Trim And mCdec(x.VALOR) = mCdec(ItemMov.VALOR) And mCstr(x.DESCRITIVO).Trim = mCstr(ItemMov.DESCRITIVO).Trim And mCdec(x.VALOR) >= 1 And mCdec(ItemMov.VALOR) >= 1)
                                ' FindIndex returns -1 when no earlier item matches, so the item
                                ' is kept as the first of its kind.
                                If I1 = -1 Then
                                    ListaMoventraSelecionada.Add(ItemMov)
                                Else
                                    ' Changes QUANT on an object that is also in TMoventra, so the
                                    ' caller's list shows the summed quantity. The merged
                                    ' duplicates stay in TMoventra but are not inserted.
                                    ListaMoventraSelecionada(I1).QUANT = mCdec(ListaMoventraSelecionada(I1).QUANT) + mCdec(ItemMov.QUANT)
                                End If
                            Next
                        Else
                            ' Same list object, not a copy. The NUMERO and id_entrega assignments
                            ' below therefore land on the caller's items.
                            ListaMoventraSelecionada = TMoventra
                        End If
                        ' Each item receives this order's Numero and IdEntrega before it is
                        ' inserted. CancelaEntrega later finds items by Id_Entrega for the MOVIM
                        ' copy and by Numero for the cancel update.
                        For i = 0 To ListaMoventraSelecionada.Count - 1
                            ListaMoventraSelecionada(i).NUMERO = Numero
                            ListaMoventraSelecionada(i).id_entrega = IdEntrega
                            Dim NovoMovEntra As New MovEntra
                            ' Passes the same cmd, so each item insert runs on this connection and
                            ' inside its transaction.
                            NovoMovEntra.InsereMoventra(ListaMoventraSelecionada(i), cmd)
                        Next
                        ' An order with no items skips the print step and is committed as it
                        ' stands.
                        If ListaMoventraSelecionada.Count > 0 Then
                            Dim XMoveEntra As New MovEntra
                            ' When enabling the items for printing fails, the whole order is
                            ' rolled back and 0 is returned, even though the header and items were
                            ' already inserted on this transaction. When the caller owns the
                            ' transaction, nothing is rolled back here and the caller must act on
                            ' the 0.
                            If XMoveEntra.HabilitaRegistrosMoventraParaImpressao(IdEntrega, cmd) = True Then
                                If Aberto Then
                                    cmd.Transaction.Commit()
                                End If
                                ' Return inside Try still runs Finally, which closes an owned
                                ' connection after the commit.
                                Return IdEntrega
                            Else
                                If Aberto Then
                                    cmd.Transaction.Rollback()
                                End If
                                Return 0
                            End If
                        Else
                            If Aberto Then
                                cmd.Transaction.Commit()
                            End If
                            Return IdEntrega
                        End If
                    Else
                        ' This branch is reached when the new row cannot be read back by its id.
                        ' An owned transaction is rolled back and 0 is returned.
                        If Aberto Then
                            cmd.Transaction.Rollback()
                        End If
                        Return 0
                    End If
                End Using
            Else
                ' This branch handles the case where Scope_Identity did not give a positive id.
                If Aberto Then
                    cmd.Transaction.Rollback()
                End If
                Return 0
            End If
        Catch ex As SqlClient.SqlException
            ' A database error rolls back only a transaction this method owns. With a caller's
            ' transaction, the caller must roll back, and it receives the error as a plain
            ' Exception.
            If Aberto Then
                cmd.Transaction.Rollback()
            End If
            Throw New Exception(ex.Message)
        Catch ex As Exception
            If Aberto Then
                cmd.Transaction.Rollback()
            End If
            Throw New Exception(ex.Message)
        Finally
            ' Only a connection this method opened is closed here. A caller's connection stays
            ' open for the caller's next steps.
            If Aberto Then
                cmd.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Mirrors an order and its items into the MySQL EntregaAPI table. It inserts when no row has
    ''' this IdEntrega and updates otherwise. NUMERO comes from the Numero argument, not
    ''' XEntrega.NUMERO. Returns False and rolls back when the write changes no row.
    ''' </summary>
    Function InsereEntregaAPI(Numero As Long, XEntrega As Entrega, TMoventra As List(Of MovEntra), IFood As Boolean, ZENVAFEN As Boolean, Neemo As Boolean, Melrelio As Boolean, Optional Wabiz As Boolean = False, Optional DeliveryDireto As Boolean = False, Optional Valvonex As Boolean = False, Optional IsTest As Boolean = False) As Boolean
        ' This is a separate MySQL command. It shares no connection or transaction with SQL
        ' Server, so the mirror can succeed or fail independently of the local insert.
        Dim CMD As New MySql.Data.MySqlClient.MySqlCommand
        Try
            CMD.Connection = New MySql.Data.MySqlClient.MySqlConnection("server=pedidos.example; user id=USUARIO; password=SENHA; database=BANCO")
            CMD.Connection.Open()
            ' The existence check on IdEntrega decides between insert and update.
            ' XEntrega.IDENTREGA must already hold the local id, because InsereEntrega returns the
            ' id without setting it on the object.
            CMD.CommandText = "Select IdEntrega From EntregaAPI Where IdEntrega=@IdEntrega"
            CMD.Parameters.Clear()
            CMD.Parameters.Add("@IdEntrega", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XEntrega.IDENTREGA
            Using dr As MySql.Data.MySqlClient.MySqlDataReader = CMD.ExecuteReader
                ' The platform columns NumeroPedidoDelivery, Delivery, IsTest, CEP and Plataforma
                ' are written only on insert. The update path leaves them as first mirrored.
                If dr.HasRows = False Then
                    ' Only seven platform flags have their own insert here. An order from any
                    ' other platform takes the Else statement, which stores no
                    ' NumeroPedidoDelivery and no Delivery.
                    If IFood Then
                        ' The IFood insert is the only one that stores FoneIFood and
                        ' CodFinalizadoraIFood. It and the Neemo insert are the only ones that
                        ' store CEP.
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,FoneIFood,CodFinalizadoraIFood,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,CEP,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco," &
                                          "@Nome,@cpf,@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente," &
                                          "@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'I',@FoneIFood," &
                                          "@CodFinalizadoraIFood,@Reference,@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@CEP,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    ElseIf ZENVAFEN Then
                        ' The ZENVAFEN statement stores no CEP and no IFood-only columns.
                        ' Melrelio, Wabiz, DeliveryDireto and Valvonex follow this same column
                        ' list with their own letters.
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco," &
                                          "@Nome,@cpf,@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente," &
                                          "@NOMEFORMA,@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'C',@Reference," &
                                          "@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    ElseIf Neemo Then
                        ' The Neemo statement adds CEP to the ZENVAFEN column list.
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,CEP,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf," &
                                          "@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA," &
                                          "@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'N',@Reference,@Complement," &
                                          "@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@CEP,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    ElseIf Melrelio Then
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf," &
                                          "@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA," &
                                          "@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'A',@Reference,@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    ElseIf Wabiz = True Then
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf," &
                                          "@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA," &
                                          "@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'W',@Reference,@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    ElseIf DeliveryDireto Then
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf," &
                                          "@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA," &
                                          "@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'D',@Reference,@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    ElseIf Valvonex Then
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "NumeroPedidoDelivery,Delivery,Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf," &
                                          "@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA," &
                                          "@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@NumeroPedidoDelivery,'O',@Reference,@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    Else
                        ' With no matching flag, IsTest, TipoDelivery and Plataforma are still
                        ' written. The platform number and the Delivery letter are not.
                        CMD.CommandText = "Insert Into EntregaAPI(IDENTREGA,EMPRESA,NUMERO,CLIENTE,DATAC,SUBTOTAL,DESCONTO,DescontoDadoPelaPlataforma,DescontoDadoPelaLoja," &
                                          "TOTAL,FUNCIONARI,BAIXA,TIPO,TARIFA,HORA,TROCO,FIADO,FORMA,NOMCLIENTE,FONE,Endereco,Nome,cpf,OBS,CODLOJA,CELULAR,DATAENTREGA,FUNCIONAP,BAIRRO,OBSCLI,SITUACAOPGTO," &
                                          "FORMACARTAO,IMPRESSO,SitCancela,motivo,PorcentTaxa,formacliente,NOMEFORMA,RETIRARBALCAO,IdCartaoTicket,Cidade,KM,Aplicacao,Entregador,Expedido,PedidoFinalizado," &
                                          "Reference,Complement,TipoPgtoDelivery,TransferidoParaApi,IsTest,TipoDelivery,Plataforma,TaxaBigEntrega)  Values (@IDENTREGA,@EMPRESA,@NUMERO,@CLIENTE,@DATAC,@SUBTOTAL,@DESCONTO," &
                                          "@DescontoDadoPelaPlataforma,@DescontoDadoPelaLoja,@TOTAL,@FUNCIONARI,@BAIXA,@TIPO,@TARIFA,@HORA,@TROCO,@FIADO,@FORMA,@NOMCLIENTE,@FONE,@Endereco,@Nome,@cpf," &
                                          "@OBS,@CODLOJA,@CELULAR,@DATAENTREGA,@FUNCIONAP,@BAIRRO,@OBSCLI,@SITUACAOPGTO,@FORMACARTAO,@IMPRESSO,@SitCancela,@motivo,@PorcentTaxa,@formacliente,@NOMEFORMA," &
                                          "@RETIRARBALCAO,@IdCartaoTicket,@Cidade,@KM,@Aplicacao,@Entregador,@Expedido,@PedidoFinalizado,@Reference,@Complement,@TipoPgtoDelivery,@TransferidoParaApi,@IsTest,@TipoDelivery,@Plataforma,@TaxaBigEntrega)"
                    End If
                Else
                    ' Each update sets TransferidoParaApi back to 'N', the same as a fresh insert.
                    CMD.CommandText = "Update EntregaAPI Set SUBTOTAL=@SUBTOTAL,DESCONTO=@DESCONTO,DescontoDadoPelaPlataforma=@DescontoDadoPelaPlataforma,DescontoDadoPelaLoja=@DescontoDadoPelaLoja,TOTAL=@TOTAL,BAIXA=@BAIXA,TARIFA=@TARIFA,HORA=@HORA,TROCO=@TROCO,FIADO=@FIADO,FORMA=@FORMA,NOMCLIENTE=@NOMCLIENTE,FONE=@FONE,Endereco=@Endereco,Nome=@Nome,cpf=@cpf,OBS=@OBS,CELULAR=@CELULAR,DATAENTREGA=@DATAENTREGA,FUNCIONAP=@FUNCIONAP,BAIRRO=@BAIRRO,OBSCLI=@OBSCLI,SITUACAOPGTO=@SITUACAOPGTO,FORMACARTAO=@FORMACARTAO,SitCancela=@SitCancela,Motivo=@Motivo,PorcentTaxa=@PorcentTaxa,formacliente=@formacliente,NOMEFORMA=@NOMEFORMA,RETIRARBALCAO=@RETIRARBALCAO,IdCartaoTicket=@IdCartaoTicket,Cidade=@Cidade,KM=@KM,Entregador=@Entregador,Expedido=@Expedido,TransferidoParaApi=@TransferidoParaApi,TaxaBigEntrega=@TaxaBigEntrega Where IdEntrega=@IdEntrega"
                End If
                ' The text chosen above runs only after this reader is closed and the parameters
                ' are rebuilt.
                dr.Close()
            End Using
            ' One parameter set serves both the insert and the update. The update names only some
            ' of these parameters.
            CMD.Parameters.Clear()
            With CMD.Parameters
                .Add("@IDENTREGA", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XEntrega.IDENTREGA
                .Add("@EMPRESA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.EMPRESA, 1, 1)
                .Add("@NUMERO", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = Numero
                .Add("@CLIENTE", MySql.Data.MySqlClient.MySqlDbType.Int64).Value = XEntrega.CLIENTE
                .Add("@DATAC", MySql.Data.MySqlClient.MySqlDbType.DateTime).Value = XEntrega.DATAC
                .Add("@SUBTOTAL", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.SUBTOTAL
                .Add("@DESCONTO", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.DESCONTO
                ' The discount fields go as Double, while SUBTOTAL, DESCONTO, TOTAL and the other
                ' money fields go as Decimal.
                .Add("@DescontoDadoPelaPlataforma", MySql.Data.MySqlClient.MySqlDbType.Double).Value = XEntrega.DescontoDadoPelaPlataforma
                .Add("@DescontoDadoPelaLoja", MySql.Data.MySqlClient.MySqlDbType.Double).Value = XEntrega.DescontoDadoPelaLoja
                .Add("@TOTAL", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.TOTAL
                .Add("@FUNCIONARI", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.FUNCIONARI, 1, 7)
                .Add("@BAIXA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.BAIXA, 1, 1)
                .Add("@TIPO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.TIPO, 1, 1)
                .Add("@TARIFA", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.TARIFA
                ' Here HORA is the first 5 characters of the HORA property, while the SQL Server
                ' insert derives it from DATAENTREGA.
                .Add("@HORA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.HORA, 1, 5)
                .Add("@TROCO", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.TROCO
                .Add("@FIADO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.FIADO, 1, 1)
                .Add("@FORMA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.FORMA, 1, 60)
                .Add("@NOMCLIENTE", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.NOMCLIENTE, 1, 100)
                ' The mirror takes the first 13 characters of FONE without removing spaces, the
                ' same as AlteraEntrega. For a long number, the mirror and the local row can
                ' therefore hold different phone values.
                .Add("@FONE", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.FONE, 1, 13)
                .Add("@FoneIFood", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.FoneIFood, 1, 100)
                .Add("@Endereco", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.Endereco, 1, 120)
                .Add("@Nome", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.Nome, 1, 20)
                .Add("@cpf", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.cpf, 1, 18)
                Dim XSTR As String = RetornaLetrasNumeroCaracteres(XEntrega.OBS)
                .Add("@OBS", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XSTR, 1, 200).Trim
                .Add("@CELULAR", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.CELULAR, 1, 20)
                .Add("@DATAENTREGA", MySql.Data.MySqlClient.MySqlDbType.DateTime).Value = XEntrega.DATAENTREGA
                ' FUNCIONAP is converted with mCint and sent as VarChar, as on the SQL Server
                ' insert.
                .Add("@FUNCIONAP", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = mCint(XEntrega.FUNCIONAP, 0)
                .Add("@BAIRRO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.BAIRRO, 1, 45)
                .Add("@OBSCLI", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.OBSCLI, 1, 80)
                .Add("@SITUACAOPGTO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.SITUACAOPGTO, 1, 1)
                .Add("@FORMACARTAO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.FORMACARTAO, 1, 120)
                .Add("@IMPRESSO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.IMPRESSO, 1, 2)
                .Add("@SitCancela", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.SitCancela, 1, 2)
                .Add("@motivo", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.motivo, 1, 100)
                .Add("@PorcentTaxa", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.PorcentTaxa
                .Add("@formacliente", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.formacliente, 1, 40)
                .Add("@NOMEFORMA", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.NOMEFORMA, 1, 100)
                .Add("@RETIRARBALCAO", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.RETIRARBALCAO, 1, 1)
                .Add("@IdCartaoTicket", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.IdCartaoTicket, 1, 110)
                .Add("@Cidade", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.Cidade, 1, 60)
                .Add("@KM", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = XEntrega.KM
                .Add("@Aplicacao", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.Aplicacao, 1, 1)
                ' CODLOJA comes from VCodLoja here too. Both CODLOJA and Entregador are declared
                ' as Int16.
                .Add("@CODLOJA", MySql.Data.MySqlClient.MySqlDbType.Int16).Value = VCodLoja
                .Add("@Entregador", MySql.Data.MySqlClient.MySqlDbType.Int16).Value = XEntrega.Entregador
                .Add("@Expedido", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(XEntrega.Expedido, 1, 2)
                ' The mirror always stores 'S', even for an automatic IFood order stored locally
                ' as 'N'.
                .Add("@PedidoFinalizado", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = "S"
                ' Only the digits of the platform order number are sent through
                ' RetornaSomenteNumero; the SQL Server table keeps the trimmed text.
                .Add("@NumeroPedidoDelivery", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = RetornaSomenteNumero(XEntrega.NumeroPedidoDelivery)
                ' CodFinalizadoraIFood is sent without the 50-character cut and the trim that the
                ' SQL Server insert applies.
                .Add("@CodFinalizadoraIFood", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = XEntrega.CodFinalizadoraIFood
                .Add("@Reference", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Reference), 1, 150).Trim
                .Add("@Complement", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Complement), 1, 150).Trim
                .Add("@TipoPgtoDelivery", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(mCstr(XEntrega.TipoPgtoDelivery).Trim(), 1, 1)
                .Add("@TransferidoParaApi", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = "N"
                ' IsTest comes from the argument, which defaults to False. It is written only on
                ' insert.
                .Add("@IsTest", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = IIf(IsTest = True, "S", "N")
                ' CEP goes through mCstr with no trim and no length cut.
                .Add("@CEP", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = mCstr(XEntrega.CEP)
                .Add("@Plataforma", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(mCstr(XEntrega.Plataforma), 1, 20).Trim
                .Add("@TipoDelivery", MySql.Data.MySqlClient.MySqlDbType.VarChar).Value = Mid(mCstr(XEntrega.TipoDelivery), 1, 40).Trim()
                .Add("@TaxaBigEntrega", MySql.Data.MySqlClient.MySqlDbType.Decimal).Value = mCdec(XEntrega.TaxaBigEntrega)
            End With
            ' The transaction starts after the lookup reader is closed. It covers the EntregaAPI
            ' write and every item insert below.
            CMD.Transaction = CMD.Connection.BeginTransaction
            ' A count of zero rolls back and returns False without sending any items.
            Dim RecordsAffected As Integer = CMD.ExecuteNonQuery
            If RecordsAffected > 0 Then
                ' Runs after an update as well as after an insert, so every item in TMoventra goes
                ' to InsereMoventraAPI on each call. Each item also gets NUMERO and id_entrega
                ' overwritten.
                For Each M As MovEntra In TMoventra
                    ' Numero comes from the argument, as it does for the header. The caller's
                    ' items are changed in place.
                    M.NUMERO = Numero
                    M.id_entrega = XEntrega.IDENTREGA
                    Dim NovoMovEntra As New MovEntra
                    ' Each item call receives the same CMD, so the item writes share this MySQL
                    ' transaction. If an item call throws, the Catch rolls back the header write
                    ' as well.
                    NovoMovEntra.InsereMoventraAPI(M, CMD)
                Next
                CMD.Transaction.Commit()
                Return True
            Else
                CMD.Transaction.Rollback()
                Return False
            End If
        Catch ex As SqlClient.SqlException
            ' MySQL errors are not SqlException, so they fall through to the general Catch. Both
            ' handlers roll back only when the transaction has been started.
            If CMD.Transaction IsNot Nothing Then CMD.Transaction.Rollback()
            Throw New Exception(ex.Message)
        Catch ex As Exception
            If CMD.Transaction IsNot Nothing Then CMD.Transaction.Rollback()
            Throw New Exception(ex.Message)
        Finally
            ' Finally closes the MySQL connection on every path.
            CMD.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest VALOR in the list, or 0 for an empty list or when no VALOR is above 0.
    ''' Example: 40, 55 and 50 give 55.
    ''' </summary>
    Function CalculaValorMaior(ZMoventra As List(Of MovEntra)) As Double
        ' Starting at 0 means zero and negative prices never win. For example, -3 and 0 give 0.
        Dim ValorMaior As Double = 0
        For Each Z As MovEntra In ZMoventra
            ' The comparison is strict, so an equal later VALOR leaves the result unchanged. Only
            ' the value matters, not which item holds it.
            If Z.VALOR > ValorMaior Then
                ValorMaior = Z.VALOR
            End If
        Next
        Return ValorMaior
    End Function
    ''' <summary>
    ''' Marks an order dispatched with the given courier, matching by Numero only, so every row with
    ''' that number is changed. Returns True when a row changed. Otherwise it reaches End Function
    ''' and returns False, the Boolean default.
    ''' </summary>
    Function ExpedirEntrega(NumeroEntrega As Long, CodigoEntregador As Long) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Try
            cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            ' Fase '3' is dispatched. InsereEntrega starts orders at '0' and CancelaEntrega sets
            ' '5'.
            cmd.CommandText = "Update Entrega Set Expedido='S',Fase='3',Entregador=" & mCint(CodigoEntregador, 0) & " Where Numero=@Numero"
            ' No transaction is used, because the single update is atomic by itself.
            cmd.Parameters.Clear()
            cmd.Parameters.Add("@Numero", SqlDbType.BigInt).Value = NumeroEntrega
            Dim RecordsAffected As Integer = cmd.ExecuteNonQuery
            If RecordsAffected > 0 Then
                Return True
            End If
        Catch ex As Exception
            ' Errors reach the caller as a plain Exception carrying only the message.
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Cancels an order. It marks the Entrega row, writes cancel rows to MOVIM for the order and
    ''' for each live item, marks the items cancelled, reopens the previous VALES row and cancels
    ''' this order's VALES, then logs the operation. The writes run in one transaction, committed
    ''' before the log is written. Returns True only when the
    ''' Entrega row was updated. It returns False when no number was given or no row matched.
    ''' </summary>
    Function CancelaEntrega(Motivo As String, XNumeroPedidoDelivery As String, NumeroEntrega As Long, ByRef Numero As Long, IFood As Boolean, ZENVAFEN As Boolean, Neemo As Boolean, Melrelio As Boolean, Wabiz As Boolean, DeliveryDireto As Boolean, Valvonex As Boolean, UberEats As Boolean, UaiRango As Boolean, DeliveryMuch As Boolean, PediZap As Boolean, AnotaAi As Boolean, Optional Rappi As Boolean = False, Optional ELREBEX As Boolean = False, Optional PedZap As Boolean = False, Optional AiqFome As Boolean = False, Optional PedeAgora As Boolean = False, Optional ByFood As Boolean = False, Optional GloriaFood As Boolean = False, Optional MeuCardapio As Boolean = False, Optional Goomer As Boolean = False, Optional Americanas As Boolean = False, Optional CardapioWeb As Boolean = False) As Boolean
        ' XNumero and IdEntrega hold the found row's local number and id. Both stay 0 unless the
        ' lookup returns a row.
        Dim XNumero As Long = 0
        Dim IdEntrega As Long = 0
        Dim CMD As New SqlClient.SqlCommand
        Try
            CMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            CMD.Connection.Open()
            ' One transaction covers the Entrega, MOVIM, Moventra and VALES writes.
            CMD.Transaction = CMD.Connection.BeginTransaction
            ' XDel is the Delivery letter used in the lookup. XDeliveryNome is used only as text
            ' in the operational log.
            Dim XDel As String = ""
            Dim XDeliveryNome As String = ""
            ' The first flag that is True wins, in the order written here. The letter must match
            ' the Delivery letter that InsereEntrega stored, or the order will not be found.
            If IFood = True Then
                XDel = "I"
                XDeliveryNome = "IFood"
            ElseIf ZENVAFEN = True Then
                XDel = "C"
                XDeliveryNome = "ZENVAFEN"
            ElseIf Neemo = True Then
                XDel = "N"
                XDeliveryNome = "Neemo"
            ElseIf Melrelio = True Then
                XDel = "A"
                XDeliveryNome = "Melrelio"
            ElseIf Wabiz = True Then
                XDel = "W"
                XDeliveryNome = "Wabiz"
            ElseIf DeliveryDireto = True Then
                XDel = "D"
                XDeliveryNome = "Delivery Direto"
            ElseIf Valvonex = True Then
                XDel = "O"
                XDeliveryNome = "FoodCrow"
            ElseIf UberEats = True Then
                XDel = "U"
                XDeliveryNome = "Uber Eats"
            ElseIf UaiRango = True Then
                XDel = "R"
                XDeliveryNome = "Uai Rango"
            ElseIf DeliveryMuch = True Then
                XDel = "M"
                XDeliveryNome = "Delivery Much"
            ElseIf PediZap = True Then
                XDel = "Z"
                XDeliveryNome = "PediZap"
            ElseIf AnotaAi = True Then
                XDel = "T"
                XDeliveryNome = "Anota Ai"
            ElseIf Rappi = True Then
                XDel = "X"
                XDeliveryNome = "Rappi"
            ElseIf ELREBEX = True Then
                XDel = "Q"
                XDeliveryNome = "Elrebex"
            ElseIf PedZap = True Then
                XDel = "L"
                XDeliveryNome = "PedZap"
            ElseIf AiqFome = True Then
                XDel = "F"
                XDeliveryNome = "Aiq Fome"
            ElseIf PedeAgora = True Then
                XDel = "G"
                XDeliveryNome = "Pede Agora"
            ElseIf ByFood = True Then
                XDel = "B"
                XDeliveryNome = "ByFood"
            ElseIf GloriaFood = True Then
                XDel = "K"
                XDeliveryNome = "Gloria Food"
            ElseIf MeuCardapio = True Then
                XDel = "J"
                XDeliveryNome = "Meu Cardapio"
            ElseIf Americanas = True Then
                XDel = "Y"
                XDeliveryNome = "Americanas"
            ElseIf Goomer = True Then
                XDel = "V"
                XDeliveryNome = "Goomer"
            ElseIf CardapioWeb = True Then
                ' CardapioWeb uses the digit '0' as its letter, the same value InsereEntrega
                ' stores for it.
                XDel = "0"
                XDeliveryNome = "Cardapio Web"
            End If
            ' A platform order number takes precedence over NumeroEntrega. With no platform flag
            ' set, XDel stays empty, and a search by platform number then filters on Delivery =
            ' '', which only matches rows stored with an empty Delivery. When both numbers are
            ' empty or zero, CommandText stays empty and the method returns False without writing
            ' anything.
            If XNumeroPedidoDelivery.Trim.Length > 0 Then
                ' Top 1 without Order By does not choose any particular row when several share the
                ' number and letter.
                CMD.CommandText = "Select Top 1 Numero,IdEntrega From Entrega Where NumeroPedidoDelivery=@NumeroPedidoDelivery And Delivery=@Delivery"
            ElseIf NumeroEntrega > 0 Then
                If XDel.Trim.Length > 0 Then
                    CMD.CommandText = "Select Top 1 Numero,IdEntrega From Entrega Where Numero=@Numero And Delivery=@Delivery"
                Else
                    ' With no platform letter, any platform's row with this Numero can be picked.
                    CMD.CommandText = "Select Top 1 Numero,IdEntrega From Entrega Where Numero=@Numero"
                End If
            End If
            ' A new SqlCommand starts with empty CommandText, so a length of 0 here means neither
            ' key was given.
            If CMD.CommandText.Length > 0 Then
                CMD.Parameters.Clear()
                ' All three parameters are added whatever the text. Here @Numero is an Int, while
                ' the cancel update below sends it as BigInt.
                CMD.Parameters.Add("@NumeroPedidoDelivery", SqlDbType.VarChar).Value = XNumeroPedidoDelivery
                CMD.Parameters.Add("@Numero", SqlDbType.Int).Value = NumeroEntrega
                CMD.Parameters.Add("@Delivery", SqlDbType.Char).Value = XDel
                Using dr As SqlClient.SqlDataReader = CMD.ExecuteReader
                    If dr.HasRows Then
                        dr.Read()
                        XNumero = mCint(dr.Item("Numero"), 0)
                        IdEntrega = mCint(dr.Item("IdEntrega"), 0)
                        dr.Close()
                        ' Matches by Numero only. Every Entrega row carrying this local number is
                        ' marked cancelled, whatever its platform.
                        CMD.CommandText = "Update Entrega Set Baixa='C',Fase='5',FUNCIONAP=@Operador Where Numero=@Numero"
                        CMD.Parameters.Clear()
                        ' From here on, Numero comes from the row that was found, not from the
                        ' NumeroEntrega argument.
                        CMD.Parameters.Add("@Numero", SqlDbType.BigInt).Value = XNumero
                        CMD.Parameters.Add("@Operador", SqlDbType.VarChar).Value = mCstr(Operador)
                        Dim RecordsAffected As Integer = CMD.ExecuteNonQuery
                        If RecordsAffected > 0 Then
                            ' One MOVIM header row per Caixa row whose DataCaixa is today. With no
                            ' such Caixa row the SELECT returns nothing and no header is written,
                            ' with no error. With two such rows, two headers are written. The date
                            ' and time are pasted into the text, and SET DATEFORMAT DMY then reads
                            ' them, so the machine's short date format must put the day first.
                            CMD.CommandText = "SET DATEFORMAT DMY INSERT INTO MOVIM(EMPRESA,datac,cartao,cancela,hora,valor,operad,funcionar,funcionap,cliente,IDCAIXA,CODLOJA,NOMECLIENTE,ENDERECO,FONE,MOTIVO,idudata,APLICACAO,NOMEPC) SELECT '2','" & Now.ToShortDateString & "',A.Numero,'E','" & Mid(Now.ToShortTimeString, 1, 5) & "',A.Total,@Operador,@Operador,@Operador,A.cliente,B.IdCaixa,A.Codloja,A.NomCliente,A.ENDERECO,A.FONE,@Motivo,0,'I','Integracao' From Entrega A, Caixa B Where A.Numero=@Numero And B.DataCaixa=@DataCaixa"
                            CMD.Parameters.Clear()
                            CMD.Parameters.Add("@Numero", SqlDbType.Int).Value = XNumero
                            ' Today's short date text is sent as a Date parameter. Only Caixa rows
                            ' dated today are joined, whatever day the order was placed.
                            CMD.Parameters.Add("@DataCaixa", SqlDbType.Date).Value = Now.ToShortDateString
                            CMD.Parameters.Add("@Operador", SqlDbType.VarChar).Value = mCstr(Operador)
                            ' Motivo is cut to 50 characters. It goes only into the MOVIM header
                            ' row; the item copies carry no reason, and the Entrega motivo column
                            ' is not changed.
                            CMD.Parameters.Add("@Motivo", SqlDbType.VarChar).Value = Mid(mCstr(Motivo), 1, 50)
                            CMD.ExecuteNonQuery()
                            ' Must run before the Moventra update below: this copy only takes
                            ' items whose CANCELA is not 'C', so once that update marks every item
                            ' 'C' this insert would copy nothing. Items are found by Id_Entrega,
                            ' but the update below finds them by Numero.
                            CMD.CommandText = "set dateformat dmy insert into movim(empresa,datac,cartao,prod,cancela,hora,quant,valor,operad,funcionar,funcionap,cliente,IDCAIXA,CODLOJA,NOMECLIENTE,ENDERECO,FONE,idudata,TipoEstorno,APLICACAO,NOMEPC,IdMoventra) select '2','" & Now.ToShortDateString & "',A.Numero,A.produto,'E',A.hora,A.quant,A.valor,C.operad,@Operador,B.funcionap,B.cliente,C.IDCAIXA,A.CODLOJA,B.NOMCLIENTE,B.ENDERECO,B.FONE,B.idudata,'2','I','',A.IdMoventra From Moventra A Inner Join Entrega B On (B.IdEntrega=A.Id_Entrega), Caixa C Where A.Id_Entrega=@IdEntrega And IsNull(A.CANCELA,'')<>'C' And C.DataCaixa=@DataCaixa"
                            CMD.Parameters.Clear()
                            ' The items are selected by the id of the found row.
                            CMD.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                            CMD.Parameters.Add("@DataCaixa", SqlDbType.Date).Value = Now.ToShortDateString
                            CMD.Parameters.Add("@Operador", SqlDbType.VarChar).Value = mCstr(Operador)
                            CMD.ExecuteNonQuery()
                            ' Marks every item of the order cancelled and turns each print flag
                            ' that is 'S' back to 'N'. Flags holding any other value, NULL
                            ' included, keep that value. Runs after the MOVIM copy above, which
                            ' depends on items not yet being 'C'.
                            CMD.CommandText = "Update Moventra Set Cancela='C',IMPRESSO=Case When IsNull(Impresso,'')='S' then 'N' Else Impresso End,ImpressoWinVideo=case when IsNull(impressoWinVideo,'')='S' then 'N' else impressoWinVideo end,IMPRESSE=case when IsNull(impresse,'')='S' then 'N' else impresse end,ImpresseWinVideo=case when IsNull(impresseWinVideo,'')='S' then 'N' else impresseWinVideo end,IMPRESSI=case when IsNull(impressi,'')='S' then 'N' else impressi end,funcionap=@Operador Where Numero=" & Trim(XNumero)
                            CMD.Parameters.Clear()
                            CMD.Parameters.Add("@Operador", SqlDbType.VarChar).Value = mCstr(Operador)
                            ' The counts from the MOVIM, Moventra and VALES statements are not
                            ' checked. An order with no items or no VALES rows is still cancelled
                            ' and committed.
                            CMD.ExecuteNonQuery()
                            ' Must run before the next statement. The subquery only looks at this
                            ' order's VALES rows whose BAIXA is not 'C', and the next statement
                            ' sets them all to 'C'. The subquery must return at most one row; with
                            ' two such rows SQL Server raises an error at this point.
                            CMD.CommandText = "UPDATE VALES SET BAIXA='N' WHERE IDVALES=(SELECT IDVALESANTERIOR FROM VALES WHERE IDENTREGA=@IDENTREGA AND BAIXA<>'C')"
                            CMD.Parameters.Clear()
                            CMD.Parameters.Add("@IDENTREGA", SqlDbType.Int).Value = IdEntrega
                            CMD.ExecuteNonQuery()
                            ' Every VALES row of the order ends as 'C', including rows that were
                            ' already 'C'.
                            CMD.CommandText = "UPDATE VALES SET BAIXA='C' WHERE IDENTREGA=@IdEntrega"
                            CMD.Parameters.Clear()
                            CMD.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                            CMD.ExecuteNonQuery()
                            ' The commit comes before the log, so the log call runs outside the
                            ' transaction. A failure while logging cannot undo the cancel that has
                            ' already been committed.
                            CMD.Transaction.Commit()
                            ' Logs the NumeroEntrega argument exactly as it was passed, not the
                            ' Numero that was found.
                            InsereLogOperacional(Operador, "Integração", XDeliveryNome, "Entrega", NumeroEntrega, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                            ' The ByRef Numero changes only on this success path. On every False
                            ' return it keeps the caller's value.
                            Numero = XNumero
                            ' The Return still runs Finally, which closes the connection after the
                            ' commit.
                            Return True
                        Else
                            ' No Entrega row changed, so nothing was written. The open transaction
                            ' ends when Finally closes the connection.
                            Return False
                        End If
                    Else
                        ' No row matched the lookup. Numero keeps the caller's value and nothing
                        ' is written.
                        Return False
                    End If
                End Using
            Else
                ' Neither key was given, so False is returned without any query.
                Return False
            End If
        Catch ex As SqlClient.SqlException
            ' Only rollback and rethrow happen here. Numero is not touched on error.
            If CMD.Transaction IsNot Nothing Then CMD.Transaction.Rollback()
            Throw New Exception(ex.Message)
        Catch ex As Exception
            If CMD.Transaction IsNot Nothing Then CMD.Transaction.Rollback()
            Throw New Exception(ex.Message)
        Finally
            CMD.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' No return type is declared, so callers receive Object holding an Entrega. The lookup uses
    ''' IdEntrega first, then Numero, then the platform order number, which has no Delivery filter.
    ''' Only the first matching row is read. When nothing matches, an Entrega with its default
    ''' values is returned, not Nothing.
    ''' </summary>
    Function RetornaEntrega(IdEntrega As Long, NumeroEntrega As Long, Optional CMD As SqlClient.SqlCommand = Nothing, Optional NumeroPedidoDelivery As String = "")
        ' This follows the FinalizaPedido pattern. A caller's open command is reused, with its
        ' text and parameters replaced, and only a connection this method opened is closed.
        Dim Aberto As Boolean = False
        Dim AbrirConexao As Boolean = False
        Try
            If CMD Is Nothing Then
                CMD = New SqlClient.SqlCommand
                AbrirConexao = True
            ElseIf CMD.Connection.State <> ConnectionState.Open Then
                AbrirConexao = True
            End If
            If AbrirConexao Then
                CMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
                CMD.Connection.Open()
                Aberto = True
            End If
            ' At least one of the three keys must be given. Otherwise CommandText is left as it
            ' was before this call.
            If IdEntrega > 0 Then
                ' The left join keeps orders whose Entregador matches no Vendas.Codigo. In that
                ' case NomeEntregador and FoneEntregador come back NULL.
                CMD.CommandText = "Set DateFormat DMY Select A.*,B.Nome as NomeEntregador,B.Fone as FoneEntregador From Entrega A Left Join Vendas B On (A.Entregador=B.Codigo) Where A.IdEntrega=@IdEntrega"
            ElseIf NumeroEntrega > 0 Then
                CMD.CommandText = "Set DateFormat DMY Select A.*,B.Nome as NomeEntregador,B.Fone as FoneEntregador From Entrega A Left Join Vendas B On (A.Entregador=B.Codigo) Where A.Numero=@Numero"
            ElseIf NumeroPedidoDelivery.Trim.Length > 0 Then
                ' No Delivery filter and no Order By are applied. When platforms share a number,
                ' whichever row the reader returns first is used.
                CMD.CommandText = "Set DateFormat DMY Select A.*,B.Nome as NomeEntregador,B.Fone as FoneEntregador From Entrega A Left Join Vendas B On (A.Entregador=B.Codigo) Where A.NumeroPedidoDelivery=@NumeroPedidoDelivery"
            End If
            ' All three parameters are always added; each statement uses only the one it names.
            CMD.Parameters.Clear()
            With CMD.Parameters
                ' IdEntrega and NumeroEntrega are Long but are sent as Int parameters.
                .Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                .Add("@Numero", SqlDbType.Int).Value = NumeroEntrega
                .Add("@NumeroPedidoDelivery", SqlDbType.VarChar).Value = NumeroPedidoDelivery
            End With
            ' The Entrega is created before the query, so it is returned with its defaults when no
            ' row matches.
            Dim XEntrega As New Entrega
            Using dr As SqlClient.SqlDataReader = CMD.ExecuteReader
                ' Only the first row is read. Fields not listed here, such as Latitude, Longitude,
                ' Plataforma and TipoDelivery, keep their defaults.
                If dr.HasRows Then
                    dr.Read()
                    ' Each column is read by name. The reader throws if a named column is absent
                    ' from the result, for example after a column is renamed.
                    XEntrega.Aplicacao = mCstr(dr.Item("Aplicacao"))
                    XEntrega.BAIRRO = mCstr(dr.Item("Bairro"))
                    XEntrega.BAIXA = mCstr(dr.Item("Baixa"))
                    XEntrega.CELULAR = mCstr(dr.Item("Celular"))
                    XEntrega.Cidade = mCstr(dr.Item("Cidade"))
                    XEntrega.UF = mCstr(dr.Item("UF"))
                    XEntrega.CLIENTE = mCint(dr.Item("Cliente"), 0)
                    XEntrega.CODLOJA = mCint(dr.Item("Codloja"), 0)
                    XEntrega.cpf = mCstr(dr.Item("CPF"))
                    XEntrega.DATAC = mCdate(dr.Item("DataC"))
                    XEntrega.DATAENTREGA = mCdate(dr.Item("DataEntrega"))
                    XEntrega.DESCONTO = mCdec(dr.Item("Desconto"))
                    XEntrega.EMPRESA = mCstr(dr.Item("Empresa"))
                    XEntrega.Endereco = mCstr(dr.Item("Endereco"))
                    XEntrega.Entregador = mCint(dr.Item("Entregador"), 0)
                    XEntrega.Expedido = mCstr(dr.Item("Expedido"))
                    XEntrega.FIADO = mCstr(dr.Item("Fiado"))
                    XEntrega.FONE = mCstr(dr.Item("Fone"))
                    XEntrega.FoneIFood = mCstr(dr.Item("FoneIFood"))
                    XEntrega.FORMA = mCstr(dr.Item("Forma"))
                    XEntrega.FORMACARTAO = mCstr(dr.Item("FormaCartao"))
                    XEntrega.formacliente = mCstr(dr.Item("FormaCliente"))
                    XEntrega.FUNCIONAP = mCstr(dr.Item("Funcionap"))
                    XEntrega.FUNCIONARI = mCstr(dr.Item("Funcionari"))
                    XEntrega.HORA = mCstr(dr.Item("Hora"))
                    XEntrega.IdCartaoTicket = mCstr(dr.Item("IdCartaoTicket"))
                    ' IDENTREGA is filled from the row, so a returned object with IDENTREGA 0
                    ' means no match.
                    XEntrega.IDENTREGA = mCint(dr.Item("IdEntrega"), 0)
                    XEntrega.IMPRESSO = mCstr(dr.Item("Impresso"))
                    XEntrega.KM = mCdec(dr.Item("KM"))
                    XEntrega.motivo = mCstr(dr.Item("Motivo"))
                    XEntrega.NOMCLIENTE = mCstr(dr.Item("NomCliente"))
                    XEntrega.Nome = mCstr(dr.Item("Nome"))
                    XEntrega.NOMEFORMA = mCstr(dr.Item("NomeForma"))
                    XEntrega.NUMERO = mCint(dr.Item("Numero"), 0)
                    XEntrega.NumeroPedidoDelivery = mCstr(dr.Item("NumeroPedidoDelivery"))
                    XEntrega.OBS = mCstr(dr.Item("Obs"))
                    XEntrega.OBSCLI = mCstr(dr.Item("ObsCli"))
                    XEntrega.PorcentTaxa = mCdec(dr.Item("PorcentTaxa"))
                    XEntrega.RETIRARBALCAO = mCstr(dr.Item("RETIRARBALCAO"))
                    XEntrega.SitCancela = mCstr(dr.Item("SitCancela"))
                    XEntrega.SITUACAOPGTO = mCstr(dr.Item("SITUACAOPGTO"))
                    XEntrega.SUBTOTAL = mCdec(dr.Item("SubTotal"))
                    XEntrega.TARIFA = mCdec(dr.Item("Tarifa"))
                    XEntrega.TIPO = mCstr(dr.Item("Tipo"))
                    XEntrega.TOTAL = mCdec(dr.Item("Total"))
                    XEntrega.TROCO = mCdec(dr.Item("Troco"))
                    XEntrega.ValorTroco = mCdec(dr.Item("ValorTroco"))
                    XEntrega.Complement = mCstr(dr.Item("Complement"))
                    XEntrega.Reference = mCstr(dr.Item("Reference"))
                    XEntrega.DescontoDadoPelaPlataforma = mCdec(dr.Item("DescontoDadoPelaPlataforma"))
                    XEntrega.DescontoDadoPelaLoja = mCdec(dr.Item("DescontoDadoPelaLoja"))
                    XEntrega.DisplayId = mCstr(dr.Item("DisplayId"))
                    XEntrega.NomeEntregador = mCstr(dr.Item("NomeEntregador"))
                    XEntrega.FoneEntregador = mCstr(dr.Item("FoneEntregador"))
                    ' EnviadaFoodyDelivery is not read here, only in RetornaListaEntrega.
                    XEntrega.UIdFoodDelivery = mCstr(dr.Item("UIdFoodDelivery"))
                    XEntrega.TaxaBigEntrega = mCdec(dr.Item("TaxaBigEntrega"))
                    XEntrega.CodigoColeta = mCstr(dr.Item("CodigoColeta"))
                End If
            End Using
            ' The object is returned even when no row matched, so callers should check IDENTREGA
            ' or NUMERO.
            Return XEntrega
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' A caller's connection is left open.
            If Aberto Then
                CMD.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Records how sending to the courier service went. BaixarEntrega stores 'S', EntregaEmEspera
    ''' stores 'E' and Falha stores 'F', tested in that order. RetornaListaEntrega stops returning
    ''' an order once it holds any of these three values.
    ''' </summary>
    Function AtualizaEntregaFoodDelivery(IdEntrega As Integer, UId As String, BaixarEntrega As Boolean, EntregaEmEspera As Boolean, Falha As Boolean, Optional CMD As SqlClient.SqlCommand = Nothing, Optional MensagemErro As String = "") As Boolean
        ' This uses the same connection ownership pattern as RetornaEntrega.
        Dim Aberto As Boolean = False
        Dim AbrirConexao As Boolean = False
        Try
            If CMD Is Nothing Then
                CMD = New SqlClient.SqlCommand
                AbrirConexao = True
            ElseIf CMD.Connection.State <> ConnectionState.Open Then
                AbrirConexao = True
            End If
            If AbrirConexao Then
                CMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
                CMD.Connection.Open()
                Aberto = True
            End If
            ' An IdEntrega of 0 or less returns False without touching the database.
            If IdEntrega > 0 Then
                ' The flags are checked in order, so when more than one is True, BaixarEntrega
                ' wins over EntregaEmEspera, which wins over Falha.
                If BaixarEntrega = True Then
                    ' With an empty UId the UIdFoodDelivery already stored is kept.
                    If UId.Trim.Length > 0 Then
                        CMD.CommandText = "Update Entrega Set EnviadaFoodyDelivery='S',UIdFoodDelivery=@UIdFoodDelivery Where IdEntrega=@IdEntrega"
                    Else
                        CMD.CommandText = "Update Entrega Set EnviadaFoodyDelivery='S' Where IdEntrega=@IdEntrega"
                    End If
                ElseIf EntregaEmEspera = True Then
                    ' The waiting state keeps whatever UIdFoodDelivery was already stored.
                    CMD.CommandText = "Update Entrega Set EnviadaFoodyDelivery='E' Where IdEntrega=@IdEntrega"
                ElseIf Falha = True Then
                    CMD.CommandText = "Update Entrega Set EnviadaFoodyDelivery='F',UIdFoodDelivery=@UIdFoodDelivery Where IdEntrega=@IdEntrega"
                Else
                    ' With no flag set, False is returned before any parameter is added.
                    Return False
                End If
            Else
                Return False
            End If
            CMD.Parameters.Clear()
            With CMD.Parameters
                .Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                ' On failure UIdFoodDelivery holds the first 50 characters of the error message
                ' instead of an id.
                If Falha Then
                    .Add("@UIdFoodDelivery", SqlDbType.VarChar).Value = Mid(MensagemErro, 1, 50)
                Else
                    ' When BaixarEntrega is set with an empty UId, this parameter is still added
                    ' but the update text does not use it.
                    .Add("@UIdFoodDelivery", SqlDbType.VarChar).Value = UId
                End If
            End With
            ' The count is 0 when no row has this IdEntrega, and the method then returns False.
            Dim RecordsAffected As Integer = CMD.ExecuteNonQuery()
            If RecordsAffected > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If Aberto Then
                CMD.Connection.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns only orders that are not cancelled and are finished, each with its items loaded.
    ''' Baixa &lt;&gt; 'C' is not true for a NULL Baixa, so such rows are also left out. IdEntrega
    ''' takes precedence over Numero, and both over the courier query.
    ''' </summary>
    Function RetornaListaEntrega(IdEntrega As Long, NumeroEntrega As Long, Optional CMD As SqlClient.SqlCommand = Nothing, Optional ExpedidaParaFoodyDelivery As Boolean = False) As List(Of Entrega)
        ' This uses the same connection ownership pattern as RetornaEntrega. A caller's command
        ' has its text and parameters replaced.
        Dim Aberto As Boolean = False
        Dim AbrirConexao As Boolean = False
        Try
            If CMD Is Nothing Then
                CMD = New SqlClient.SqlCommand
                AbrirConexao = True
            ElseIf CMD.Connection.State <> ConnectionState.Open Then
                AbrirConexao = True
            End If
            If AbrirConexao Then
                CMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
                CMD.Connection.Open()
                Aberto = True
            End If
            ' When IdEntrega is given, the list holds only rows with that id that also pass the
            ' Baixa and PedidoFinalizado filters.
            If IdEntrega > 0 Then
                CMD.CommandText = "Set DateFormat DMY Select A.*,B.Nome as NomeEntregador,B.Fone as FoneEntregador From Entrega A Left Join Vendas B On (A.Entregador=B.Codigo) Where A.IdEntrega=@IdEntrega And A.Baixa<>'C' And IsNull(A.PedidoFinalizado,'')='S'"
            ElseIf NumeroEntrega > 0 Then
                ' Every row with this Numero passes, so the list can hold rows of several
                ' platforms.
                CMD.CommandText = "Set DateFormat DMY Select A.*,B.Nome as NomeEntregador,B.Fone as FoneEntregador From Entrega A Left Join Vendas B On (A.Entregador=B.Codigo) Where A.Numero=@Numero And A.Baixa<>'C' And IsNull(A.PedidoFinalizado,'')='S'"
            ElseIf ExpedidaParaFoodyDelivery Then
                ' Covers yesterday from midnight through today 23:59:59. Example: run on 15/03, it
                ' covers 14/03 00:00 to 15/03 23:59:59. The dates are pasted as text under SET
                ' DATEFORMAT DMY, so the short date format must be day first. Orders already
                ' marked 'S', 'E' or 'F' for the courier service are left out.
                CMD.CommandText = "Set DateFormat DMY Select A.*,B.Nome as NomeEntregador,B.Fone as FoneEntregador From Entrega A Left Join Vendas B On (A.Entregador=B.Codigo) Where A.DataC Between '" & Now.AddDays(-1).ToShortDateString & "' And '" & Now.ToShortDateString & " 23:59:59' And A.Baixa<>'C' And IsNull(A.PedidoFinalizado,'')='S' And IsNull(A.EnviadaFoodyDelivery,'') Not In ('S','E','F')"
            End If
            ' Only @IdEntrega and @Numero are added. The courier query pastes its dates into the
            ' text and uses neither parameter. With no key and ExpedidaParaFoodyDelivery False,
            ' CommandText keeps its earlier value.
            CMD.Parameters.Clear()
            With CMD.Parameters
                .Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                .Add("@Numero", SqlDbType.Int).Value = NumeroEntrega
            End With
            Dim ListaEntrega As New List(Of Entrega)
            Using dr As SqlClient.SqlDataReader = CMD.ExecuteReader
                If dr.HasRows Then
                    ' Do While dr.Read reads every returned row, unlike the single Read in
                    ' RetornaEntrega.
                    Do While dr.Read
                        Dim XEntrega As New Entrega
                        XEntrega.Aplicacao = mCstr(dr.Item("Aplicacao"))
                        XEntrega.BAIRRO = mCstr(dr.Item("Bairro"))
                        XEntrega.BAIXA = mCstr(dr.Item("Baixa"))
                        XEntrega.CELULAR = mCstr(dr.Item("Celular"))
                        XEntrega.Cidade = mCstr(dr.Item("Cidade"))
                        XEntrega.UF = mCstr(dr.Item("UF"))
                        XEntrega.CLIENTE = mCint(dr.Item("Cliente"), 0)
                        XEntrega.CODLOJA = mCint(dr.Item("Codloja"), 0)
                        XEntrega.cpf = mCstr(dr.Item("CPF"))
                        XEntrega.DATAC = mCdate(dr.Item("DataC"))
                        XEntrega.DATAENTREGA = mCdate(dr.Item("DataEntrega"))
                        XEntrega.DESCONTO = mCdec(dr.Item("Desconto"))
                        XEntrega.EMPRESA = mCstr(dr.Item("Empresa"))
                        XEntrega.Endereco = mCstr(dr.Item("Endereco"))
                        XEntrega.Entregador = mCint(dr.Item("Entregador"), 0)
                        XEntrega.Expedido = mCstr(dr.Item("Expedido"))
                        XEntrega.FIADO = mCstr(dr.Item("Fiado"))
                        XEntrega.FONE = mCstr(dr.Item("Fone"))
                        XEntrega.FoneIFood = mCstr(dr.Item("FoneIFood"))
                        XEntrega.FORMA = mCstr(dr.Item("Forma"))
                        XEntrega.FORMACARTAO = mCstr(dr.Item("FormaCartao"))
                        XEntrega.formacliente = mCstr(dr.Item("FormaCliente"))
                        XEntrega.FUNCIONAP = mCstr(dr.Item("Funcionap"))
                        XEntrega.FUNCIONARI = mCstr(dr.Item("Funcionari"))
                        XEntrega.HORA = mCstr(dr.Item("Hora"))
                        XEntrega.IdCartaoTicket = mCstr(dr.Item("IdCartaoTicket"))
                        XEntrega.IDENTREGA = mCint(dr.Item("IdEntrega"), 0)
                        XEntrega.IMPRESSO = mCstr(dr.Item("Impresso"))
                        XEntrega.KM = mCdec(dr.Item("KM"))
                        XEntrega.motivo = mCstr(dr.Item("Motivo"))
                        XEntrega.NOMCLIENTE = mCstr(dr.Item("NomCliente"))
                        XEntrega.Nome = mCstr(dr.Item("Nome"))
                        XEntrega.NOMEFORMA = mCstr(dr.Item("NomeForma"))
                        XEntrega.NUMERO = mCint(dr.Item("Numero"), 0)
                        XEntrega.NumeroPedidoDelivery = mCstr(dr.Item("NumeroPedidoDelivery"))
                        XEntrega.OBS = mCstr(dr.Item("Obs"))
                        XEntrega.OBSCLI = mCstr(dr.Item("ObsCli"))
                        XEntrega.PorcentTaxa = mCdec(dr.Item("PorcentTaxa"))
                        XEntrega.RETIRARBALCAO = mCstr(dr.Item("RETIRARBALCAO"))
                        XEntrega.SitCancela = mCstr(dr.Item("SitCancela"))
                        XEntrega.SITUACAOPGTO = mCstr(dr.Item("SITUACAOPGTO"))
                        XEntrega.SUBTOTAL = mCdec(dr.Item("SubTotal"))
                        XEntrega.TARIFA = mCdec(dr.Item("Tarifa"))
                        XEntrega.TIPO = mCstr(dr.Item("Tipo"))
                        XEntrega.TOTAL = mCdec(dr.Item("Total"))
                        XEntrega.TROCO = mCdec(dr.Item("Troco"))
                        XEntrega.ValorTroco = mCdec(dr.Item("ValorTroco"))
                        XEntrega.Complement = mCstr(dr.Item("Complement"))
                        XEntrega.Reference = mCstr(dr.Item("Reference"))
                        ' LocalizacaoLatLong, Latitude and Longitude are read here so that the
                        ' coordinate split below can work.
                        XEntrega.LocalizacaoLatLong = mCstr(dr.Item("LocalizacaoLatLong"))
                        XEntrega.Latitude = mCstr(dr.Item("Latitude"))
                        XEntrega.Longitude = mCstr(dr.Item("Longitude"))
                        XEntrega.UIdFoodDelivery = mCstr(dr.Item("UidFoodDelivery"))
                        ' EnviadaFoodyDelivery is read here. The courier query has already
                        ' excluded rows holding 'S', 'E' or 'F'.
                        XEntrega.EnviadaFoodyDelivery = mCstr(dr.Item("EnviadaFoodyDelivery"))
                        XEntrega.DescontoDadoPelaPlataforma = mCdec(dr.Item("DescontoDadoPelaPlataforma"))
                        XEntrega.DescontoDadoPelaLoja = mCdec(dr.Item("DescontoDadoPelaLoja"))
                        ' Fills Latitude from the text before the first comma when Latitude is
                        ' empty. Example: "-23.55,-46.63" has its comma at index 6, and Mid(1, 6)
                        ' gives "-23.55". Without a comma, or with one at index 0, the whole text
                        ' is used.
                        If XEntrega.LocalizacaoLatLong.Trim.Length > 0 And XEntrega.Latitude.Trim.Length = 0 Then
                            If XEntrega.LocalizacaoLatLong.IndexOf(",") > 0 Then
                                XEntrega.Latitude = Mid(XEntrega.LocalizacaoLatLong, 1, XEntrega.LocalizacaoLatLong.IndexOf(",")).Replace(",", "")
                            Else
                                XEntrega.Latitude = XEntrega.LocalizacaoLatLong
                            End If
                        End If
                        ' Longitude is filled independently of Latitude. A row with Latitude set
                        ' but Longitude empty still gets its Longitude from the pair.
                        If XEntrega.LocalizacaoLatLong.Trim.Length > 0 And XEntrega.Longitude.Trim.Length = 0 Then
                            If XEntrega.LocalizacaoLatLong.IndexOf(",") > 0 Then
                                ' Starts at the comma itself, and Replace removes it. In the
                                ' example, Mid(7) gives ",-46.63", which becomes "-46.63". Replace
                                ' also drops any further commas.
                                XEntrega.Longitude = Mid(XEntrega.LocalizacaoLatLong, XEntrega.LocalizacaoLatLong.IndexOf(",") + 1).Replace(",", "")
                            Else
                                ' Without a usable comma, Latitude and Longitude both receive the
                                ' same full text.
                                XEntrega.Longitude = XEntrega.LocalizacaoLatLong
                            End If
                        End If
                        ' Cleared so that consumers of the list only see Latitude and Longitude.
                        XEntrega.LocalizacaoLatLong = ""
                        ' The courier name and phone come from the Vendas join and are empty when
                        ' no courier matches.
                        XEntrega.NomeEntregador = mCstr(dr.Item("NomeEntregador"))
                        XEntrega.FoneEntregador = mCstr(dr.Item("FoneEntregador"))
                        XEntrega.TaxaBigEntrega = mCdec(dr.Item("TaxaBigEntrega"))
                        XEntrega.CodigoColeta = mCstr(dr.Item("CodigoColeta"))
                        ' A new MovEntra per order only serves to call RetornaListaMoventra. That
                        ' means one extra item query for each order read.
                        Dim MEntrega As New MovEntra
                        ' CMD is not passed because dr is still open on its connection at this
                        ' point.
                        XEntrega.ListaMoventra = MEntrega.RetornaListaMoventra(XEntrega.IDENTREGA, Nothing)
                        ListaEntrega.Add(XEntrega)
                    Loop
                End If
            End Using
            ' The list is empty, not Nothing, when no row passes the filters.
            Return ListaEntrega
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Only a connection this method opened is closed, after all rows and their items have
            ' been read.
            If Aberto Then
                CMD.Connection.Close()
            End If
        End Try
    End Function
End Class
