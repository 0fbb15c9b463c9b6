' Manages Termin1 item rows on the ConexaoTaltatix database and the Cartao, Config, Entrega, MOVIM
' and MovEntra rows they touch. When a delivery is moved onto a table, it also writes the
' vmx_pedido tables on ConexaoPreVenda. TransformaEntregaEmTermin1 builds a Termin1 for each
' delivery item and hands it to InsereTermin1 on its own transactional command, so every insert,
' its Cartao update and its Config.registr2 bump commit or roll back together. A sync cycle runs
' through flags on Termin1: unsent rows are listed, marked sent with the returned id, cancelled by
' that id, listed again as cancelled, and finally closed out by ExcluiTermin1ParaOiMenu. Every
' method except ImprimeProdutosCozinha rethrows database failures as a plain Exception holding
' only the message, while ImprimeProdutosCozinha turns every failure into False.
Imports System.Data.SqlClient
''' <summary>
''' One Termin1 row per item on a card tab, with properties mirroring the table's columns. The
''' methods work from their arguments and the database, not from the instance's own property values.
''' Each opens its own connection from ConexaoTaltatix unless a command is passed in.
''' </summary>
Public Class Termin1
    ''' <summary>
    ''' Identity of the row. InsereTermin1 never sends it and gets the new value back from
    ''' Scope_Identity, while the list readers fill it through mCint.
    ''' </summary>
    Public Property IdTermin1 As Long
    ''' <summary>
    ''' The first four characters hold the card number and the rest the card's sequence.
    ''' InsereTermin1 cuts the first four to update Cartao and DependenteCartao, and the joined list
    ''' queries match Cartao plus the sequence right-aligned in four spaces, so those queries see
    ''' only rows of the card's current sequence.
    ''' </summary>
    Public Property CARTAO As String
    Public Property PROD As Long
    Public Property CANCELA As String
    ''' <summary>
    ''' Every list query in this class leaves out rows whose quantity is zero or less.
    ''' </summary>
    Public Property QUANT As Double
    Public Property VALOR As Double
    Public Property TIPO As String
    Public Property FUNCIONAR As String
    ''' <summary>
    ''' Kept as text. InsereTermin1 does not send it and stores GETDATE() in the column instead, so
    ''' a value set here before an insert is not what ends up in the table.
    ''' </summary>
    Public Property DATAC As String
    Public Property DESCONTO As String
    Public Property MAQUINO As String
    ''' <summary>
    ''' When above zero, InsereTermin1 also makes sure a DependenteCartao row exists for this card
    ''' and dependent number.
    ''' </summary>
    Public Property DEPENDE As Integer
    Public Property HORA As String
    Public Property Vinculo As String
    ''' <summary>
    ''' Rows whose value is in the fixed exclusion list repeated in each list query are never
    ''' returned by them.
    ''' </summary>
    Public Property INDICEAGRU As String
    Public Property PROCESSADO As String
    Public Property IMPRESSO As String
    Public Property OBS As String
    Public Property NOMEPROD As String
    Public Property NOMEVENDED As String
    Public Property MAIOR As String
    Public Property COMISSAO As String
    Public Property IMPRA As String
    Public Property IMPRB As String
    Public Property COZA As String
    Public Property COZB As String
    Public Property VALORREAL As Double
    Public Property FISCAL As String
    Public Property DEPART As String
    Public Property NroImpressao As String
    Public Property GRUPO As String
    Public Property BARRA As String
    Public Property ALIQICMS As Double
    Public Property FINALIDADE As String
    Public Property USOIMP1 As String
    Public Property USOIMP2 As String
    Public Property WINVIDEO As String
    Public Property HORAI As String
    Public Property HORAF As String
    Public Property MESA As Integer
    Public Property VALOBS As Double
    Public Property PROMOC1 As String
    Public Property QTDERESTPROMOC1 As Double
    Public Property TRANSFERIDO As String
    Public Property DIASLOCACAO As Integer
    Public Property CODLOJA As Integer
    Public Property IMPRESSE As String
    Public Property fidelizado As Double
    Public Property AlterouPrecoVenda As String
    ''' <summary>
    ''' InsereTermin1 always stores "I" in this column, whatever the property holds.
    ''' </summary>
    Public Property aplicacao As String
    Public Property display As String
    Public Property FUNCIONAP As String
    Public Property obsgeral As String
    Public Property COMBO As String
    Public Property IDCOMBO As Long
    Public Property idOpcaoCombo As Long
    Public Property COZC As String
    Public Property IMPRC As String
    Public Property IMPRESSI As String
    ''' <summary>
    ''' The key that ExcluiTermin1 and RetornaListaTermin1 match on. InsereTermin1 can set it to the
    ''' row's own IdTermin1, and AlteraTermin1ComIDOiMenu overwrites it with the id it is given.
    ''' </summary>
    Public Property IdLanctoAppIntegracao As String
    ''' <summary>
    ''' Matched instead of IdLanctoAppIntegracao when RetornaListaTermin1 is called with OiMenu set
    ''' to True.
    ''' </summary>
    Public Property IdAppIntegracaoMesaOiMenu As String
    ''' <summary>
    ''' AlteraTermin1ComIDOiMenu sets this to 'S'. Rows without 'S' feed
    ''' RetornaListaTermin1ParaLancarNoOiMenu, and rows with it can feed
    ''' RetornaListaTermin1CanceladosParaCancelarNoOiMenu.
    ''' </summary>
    Public Property TransferidoAPIOiMenu As String
    Public Property RecebidoAPIJimiRobo As String

    ''' <summary>
    ''' Resets all print flags of the listed rows to 'N' and sets TIPO to 'C'. It takes a
    ''' comma-separated list of IdTermin1 values. Every failure, including a bad id or a database
    ''' error, is reported as False rather than thrown, and False also comes back when no row
    ''' matched.
    ''' </summary>
    Public Function ImprimeProdutosCozinha(RelacaoIdTermin1 As String) As Boolean
        Dim cmm As New SqlCommand
        Try
            cmm.Connection = New SqlConnection(ConexaoTaltatix)
            cmm.Connection.Open()

            cmm.Parameters.Clear()
            ' Each id gets its own BigInt parameter, so the IN list is built only from parameter
            ' names. For example, "12, 15" splits to "12" and " 15", which become @Id0=12 and
            ' @Id1=15 and the clause IN (@Id0,@Id1). An empty or non-numeric piece makes CLng
            ' throw, which ends in False.
            Dim ListaIds() As String = RelacaoIdTermin1.Split(","c)
            Dim NomesParametros As New List(Of String)
            For i As Integer = 0 To ListaIds.Length - 1
                NomesParametros.Add("@Id" & i)
                cmm.Parameters.Add("@Id" & i, SqlDbType.BigInt).Value = CLng(ListaIds(i).Trim)
            Next
            cmm.CommandText = "update termin1 set IMPRESSO='N',IMPRESSE='N',IMPRESSI='N',IMPRESSOWINVIDEO='N',IMPRESSEWINVIDEO='N',TIPO='C' Where IdTermin1 In (" & String.Join(",", NomesParametros) & ")"
            ' True needs at least one updated row. Ids that match nothing are passed over, so a
            ' list with one existing id among unknown ones still returns True.
            If cmm.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Flags the card for Mesa with CHAMAGARCON='S' and stores the message. A table with no Cartao
    ''' row is updated zero times without an error.
    ''' </summary>
    Public Function ChamaGarcon(Mesa As String, MensagemChamaGarcon As String)
        Dim cmm As New SqlCommand
        Try
            cmm.Connection = New SqlConnection(ConexaoTaltatix)
            cmm.Connection.Open()

            cmm.CommandText = "UPDATE CARTAO SET CHAMAGARCON='S',MsgChamaGarcon=@MsgChamaGarcon WHERE CARTAO=@CARTAO"
            cmm.Parameters.Clear()
            ' The table number is passed through ColocaEspaco to four positions, the same form
            ' EnviaConta and RetornaListaTermin1 use when looking up Cartao.
            cmm.Parameters.Add("@CARTAO", SqlDbType.VarChar).Value = ColocaEspaco(Mesa.Trim, 4)
            ' At most the first 500 characters of the message are kept, and they are then trimmed,
            ' so trailing spaces inside that window are also dropped.
            cmm.Parameters.Add("@MsgChamaGarcon", SqlDbType.VarChar).Value = Mid(MensagemChamaGarcon, 1, 500).Trim
            cmm.ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Looks up the card's current SEQUENCIA, runs the Poc_EnviaConta procedure for that account,
    ''' then stamps the card and bumps Config.registr2. When no card row exists for Mesa, the reader
    ''' has no rows and the method ends without doing anything or raising an error.
    ''' </summary>
    Public Function EnviaConta(Mesa As String)
        Dim cmm As New SqlCommand
        Try
            cmm.Connection = New SqlConnection(ConexaoTaltatix)
            cmm.Connection.Open()

            cmm.CommandText = "SELECT SEQUENCIA FROM CARTAO WHERE CARTAO=@CARTAO"
            cmm.Parameters.Clear()
            cmm.Parameters.Add("@CARTAO", SqlDbType.VarChar).Value = ColocaEspaco(Mesa.Trim, 4)
            Using dr As SqlDataReader = cmm.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    ' The procedure receives the account, the table and the operator and machine
                    ' from the shared Operador and VMaquina values. The other three arguments are
                    ' fixed in the text.
                    cmm.CommandText = "EXEC Poc_EnviaConta @Conta,1,@Mesa,'',@Operador,0,@Maquina"
                    cmm.Parameters.Clear()
                    ' @Conta joins the four-position table number with the four-position sequence,
                    ' the same card-plus-sequence form stored in Termin1.CARTAO. SEQUENCIA is read
                    ' here, before the reader closes and the row is gone.
                    cmm.Parameters.Add("@Conta", SqlDbType.VarChar).Value = ColocaEspaco(Mesa.Trim, 4) & ColocaEspaco(Trim(CStr(dr("SEQUENCIA"))), 4)
                    cmm.Parameters.Add("@Mesa", SqlDbType.VarChar).Value = ColocaEspaco(Mesa.Trim, 4)
                    cmm.Parameters.Add("@Operador", SqlDbType.VarChar).Value = Operador
                    cmm.Parameters.Add("@Maquina", SqlDbType.VarChar).Value = VMaquina
                    ' The reader must be closed before ExecuteNonQuery because the command shares
                    ' one connection. SqlClient refuses a second command on a connection while a
                    ' reader is open on it.
                    dr.Close()
                    cmm.ExecuteNonQuery()
                    ' HORA always becomes now. HORAL is reset to now only when DATEDIFF in hours
                    ' from HORAL exceeds 20, so a HORAL 25 hours back is replaced and one 3 hours
                    ' back is kept. The card is also set to muda='A' and situac='U' under the
                    ' current Operador.
                    cmm.CommandText = "set dateformat dmy update cartao set HORA=GETDATE(),HORAL=CASE WHEN DATEDIFF(hh,HORAL,GETDATE())>20 THEN GETDATE() ELSE HORAL END,operad=@Operador,muda='A',situac='U' Where Cartao=@Cartao"
                    cmm.Parameters.Clear()
                    cmm.Parameters.Add("@CARTAO", SqlDbType.VarChar).Value = ColocaEspaco(Mesa.Trim, 4)
                    cmm.Parameters.Add("@Operador", SqlDbType.VarChar).Value = Operador
                    cmm.ExecuteNonQuery()
                    ' This bump of registr2 mirrors the one InsereTermin1 performs after each
                    ' inserted item.
                    cmm.CommandText = "update config set registr2 = registr2 + 1"
                    cmm.ExecuteNonQuery()
                End If
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the first column of the first Config row. With no Config row nothing is returned
    ''' explicitly, so the function yields 0. Errors are logged through InsereLogOperacional with
    ''' the full exception text before being rethrown.
    ''' </summary>
    Public Function RetornaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega() As Long
        Dim cmm As New SqlCommand
        Try
            cmm.Connection = New SqlConnection(ConexaoTaltatix)
            cmm.Connection.Open()
            cmm.CommandText = "Select NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega From Config"
            Using dr As SqlDataReader = cmm.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    ' The column value is converted to Long on return, matching the function's
                    ' declared type.
                    Return dr.Item(0)
                End If
            End Using
        Catch ex As Exception
            Dim TextoExcept As String = ex.ToString
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "RetornaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega", 1, "Exception", " ", "Exception - Catch - " & TextoExcept, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New Exception(ex.Message)
        Finally
            cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Advances the Config counter by one step and wraps it. If the current value is at or past the
    ''' final one, the column is reset; otherwise current plus one is stored. With a final of 50, a
    ''' current of 49 writes 50, and a current of 50 or 51 goes back to the start. Config is not
    ''' reread, so the value passed in alone decides the result.
    ''' </summary>
    Public Function AvancaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega(NumeroAtualMesaCartaoTransferencia As Integer, NumeroInicialMesaCartaoTransferencia As Integer, NumeroFinalMesaCartaoTransferencia As Integer)
        Dim cmm As New SqlCommand
        Try
            cmm.Connection = New SqlConnection(ConexaoTaltatix)
            cmm.Connection.Open()
            If NumeroAtualMesaCartaoTransferencia >= NumeroFinalMesaCartaoTransferencia Then
                ' The reset reads the start value from Config's own
                ' NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega column within the same
                ' update.
                cmm.CommandText = "Update Config Set NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega=NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega"
                cmm.ExecuteNonQuery()
            Else
                cmm.CommandText = "Update Config Set NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega=@NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega"
                cmm.Parameters.Clear()
                cmm.Parameters.Add("@NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega", SqlDbType.Int).Value = NumeroAtualMesaCartaoTransferencia + 1
                cmm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            Dim TextoExcept As String = ex.ToString
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "RetornaNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega", 1, "Exception", " ", "Exception - Catch - " & TextoExcept, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New Exception(ex.Message)
        Finally
            cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Moves a delivery's items onto the tab for Mesa. It assigns the table to the delivery,
    ''' mirrors each item into vmx_pedido and vmx_pedido_item on the ConexaoPreVenda connection, inserts
    ''' matching Termin1 rows, marks the delivery transferred, writes a MOVIM entry and cancels the
    ''' delivery's MovEntra rows. It returns False with MotivoErro when a rule fails and throws on
    ''' database errors.
    ''' </summary>
    Public Function TransformaEntregaEmTermin1(IdEntrega As Integer, Mesa As Integer, ByRef MotivoErro As String, Optional Plataforma As String = "") As Boolean
        ' Stays True until an InsereTermin1 call returns 0. An entrega with no MovEntra rows
        ' leaves it True, so the entrega is still marked transferred even though nothing is added
        ' to the tab.
        Dim SucessoGravaTermin1 As Boolean = True
        Dim cmm As New SqlCommand
        Dim cmm2 As New SqlCommand
        Try
            cmm.Connection = New SqlConnection(ConexaoTaltatix)
            cmm.Connection.Open()

            ' cmm2 carries its own transaction on a second database. Commits and rollbacks on cmm
            ' never affect it, so each exit path below handles the two transactions separately.
            cmm2.Connection = New SqlConnection(ConexaoPreVenda)
            cmm2.Connection.Open()

            ' Both ids must be positive before any transaction begins. The Catch tests the same
            ' condition before rolling back, because Transaction is set only inside this branch.
            If IdEntrega > 0 And Mesa > 0 Then
                cmm.Transaction = cmm.Connection.BeginTransaction
                cmm2.Transaction = cmm2.Connection.BeginTransaction
                ' Assigning the table is the first write in the transaction. Zero affected rows
                ' means no such IdEntrega, and the method ends with MotivoErro before reading the
                ' card or items.
                cmm.CommandText = "Update Entrega Set Mesa=@Mesa Where IdEntrega=@IdEntrega"
                cmm.Parameters.Clear()
                cmm.Parameters.Add("@Mesa", SqlDbType.VarChar).Value = Mesa.ToString.Trim
                cmm.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = IdEntrega
                If cmm.ExecuteNonQuery > 0 Then
                    Dim crt As New Cartao
                    crt = crt.RetornaCartao(Mesa)

                    Dim ent As New Entrega
                    ' RetornaEntrega is handed cmm, the command that holds the open transaction
                    ' and the Mesa assignment just made. The card above is looked up by the table
                    ' number alone.
                    ent = ent.RetornaEntrega(IdEntrega, 0, cmm, "")

                    ' Work proceeds only for an entrega that was found, has BAIXA "N", and a card
                    ' whose number is non-blank and whose SITUAC is not "D". Anything else rolls
                    ' back cmm, undoing the Mesa assignment, and rolls back cmm2 under the Vmx
                    ' conditions.
                    If ent.IDENTREGA > 0 And ent.BAIXA = "N" And crt.CARTAO.Trim.Length > 0 And crt.SITUAC <> "D" Then
                        Dim LctosEntrega As New List(Of MovEntra)
                        Dim MovEnt As New MovEntra
                        ' The entrega's MovEntra items drive the loop. Each one produces a
                        ' vmx_pedido_item row on cmm2 and a Termin1 row on cmm.
                        LctosEntrega = MovEnt.RetornaListaMoventra(IdEntrega, Nothing)
                        If LctosEntrega.Count > 0 Then
                            For Each LA In LctosEntrega
                                Dim vmx_moeda As String

                                ' NumVmx is shared state outside this method. A blank value is
                                ' replaced with "1" and stays changed afterward.
                                If NumVmx.Trim.Length = 0 Then
                                    NumVmx = "1"
                                End If
                                vmx_moeda = "1"

                                ' vmx_moeda becomes the OrigemDaVenda of each item: "1" by
                                ' default, and "2" or "3" for the two Plataforma strings tested
                                ' here. Any other string, including the empty default, keeps "1".
                                If Plataforma = "IFOODMERCHANT" Then vmx_moeda = "2" Else If Plataforma = "ANOTAAI" Then vmx_moeda = "3"

                                ' Looks for an existing header for this card and store with
                                ' entrega='0'. If one exists, its Situacao decides whether the
                                ' order is rebuilt or appended to.
                                cmm2.CommandText = "Select SITUACAO from vmx_pedido where cod_pedido=@cod_pedido and entrega='0' and cod_loja = @cod_loja"
                                cmm2.Parameters.Clear()
                                cmm2.Parameters.Add("@cod_pedido", SqlDbType.Int).Value = crt.CARTAO
                                cmm2.Parameters.Add("@cod_loja", SqlDbType.Int).Value = NumVmx
                                Using dr2 As SqlDataReader = cmm2.ExecuteReader
                                    If dr2.HasRows Then
                                        dr2.Read()
                                        ' A Situacao of "3" or "4" makes the order be dropped and
                                        ' recreated. The header, its items and the Termin1 rows
                                        ' for this table number are deleted, then a fresh header
                                        ' with situacao 2 is inserted.
                                        If mCstr(dr2("Situacao")) = "3" Or mCstr(dr2("Situacao")) = "4" Then
                                            dr2.Close()
                                            ' The delete reuses the @cod_pedido and @cod_loja
                                            ' parameters still on the command from the Situacao
                                            ' lookup. Parameters are cleared only before the new
                                            ' header is inserted.
                                            cmm2.CommandText = "Delete from vmx_pedido where cod_pedido=@cod_pedido and entrega='0' and cod_loja = @cod_loja"
                                            cmm2.ExecuteNonQuery()

                                            cmm2.CommandText = "Delete from vmx_pedido_item where cod_pedido=@cod_pedido and cod_loja = @cod_loja"
                                            cmm2.ExecuteNonQuery()

                                            ' This runs on cmm2, the ConexaoPreVenda connection and its
                                            ' transaction, not on cmm, so a rollback of cmm does
                                            ' not undo it.
                                            cmm2.CommandText = "DELETE FROM TERMIN1 WHERE MESA = @cod_pedido"
                                            cmm2.ExecuteNonQuery()

                                            ' nome_cliente is placed into the SQL text as the
                                            ' two-digit day, the two-digit month and the last two
                                            ' characters of the four-place year, followed by
                                            ' PEDTEC. Unlike the header inserted in the no-header
                                            ' branch, this one does not record IdEntrega.
                                            cmm2.CommandText = "Insert into vmx_pedido (Cod_loja,cod_funcionario_liberador,cod_pedido,cod_loja_saida_mercadoria,data_pedido,entrega,termo_encomenda,nome_cliente,cnpj,inscricao_estadual,codigo_cliente,situacao,presente,data_cadastro,forma_geracao_pedido,cod_vendedor,data_ultima_alteracao,controle,valor_desconto,taxa_entrega,PgtoOnLine) values (@cod_loja,0,@cod_pedido,@cod_loja, getdate(),'0','00000','" & ColocaZero(Now.Day.ToString.Trim, 2) & ColocaZero(Now.Month.ToString.Trim, 2) & Microsoft.VisualBasic.Right(ColocaZero(Now.Year.ToString.Trim, 4), 2) & "PEDTEC','000000000000000','0000000000000000','0000000000000000',2,0,GETDATE(),1,0,GETDATE(),'000',@valor_desconto,@taxa_entrega,@PgtoOnLine)"
                                            cmm2.Parameters.Clear()
                                            cmm2.Parameters.Add("@cod_loja", SqlDbType.Int).Value = NumVmx
                                            cmm2.Parameters.Add("@cod_pedido", SqlDbType.Int).Value = crt.CARTAO
                                            cmm2.Parameters.Add("@taxa_entrega", SqlDbType.Decimal).Value = ent.TARIFA + ent.TaxaBigEntrega
                                            cmm2.Parameters.Add("@valor_desconto", SqlDbType.Decimal).Value = ent.DESCONTO + ent.DescontoDadoPelaPlataforma
                                            cmm2.Parameters.Add("@PgtoOnLine", SqlDbType.Char).Value = ent.SITUACAOPGTO
                                            cmm2.ExecuteNonQuery()
                                        Else
                                            dr2.Close()
                                        End If
                                        ' The next item number is the current maximum plus one,
                                        ' with the CASE returning 0 for an order without items.
                                        ' After a rebuild, the first item is therefore numbered 1.
                                        Dim iSeq As Integer = 0
                                        cmm2.CommandText = "Select case when max(cod_pedido_item) is null then 0 else max(cod_pedido_item) end from vmx_pedido_item where cod_pedido=@cod_pedido and cod_loja = @cod_loja"
                                        cmm2.Parameters.Clear()
                                        cmm2.Parameters.Add("@cod_pedido", SqlDbType.Int).Value = crt.CARTAO
                                        cmm2.Parameters.Add("@cod_loja", SqlDbType.Int).Value = NumVmx
                                        Using drI As SqlDataReader = cmm2.ExecuteReader
                                            If drI.HasRows Then
                                                drI.Read()
                                                iSeq = CInt(drI(0))
                                            End If
                                            drI.Close()
                                        End Using

                                        ' The item takes the barcode when the MovEntra has one,
                                        ' otherwise the product code, both through ColocaZero to
                                        ' 17 places. cod_vendedor is Operador converted by mCint
                                        ' with 0 as its fallback.
                                        cmm2.CommandText = "insert into vmx_pedido_item(cod_loja,cod_pedido,cod_pedido_item,cod_mercadoria,cod_vendedor,data_cadastro,data_ultima_alteracao,controle,cod_departamento,cod_tributacao,grupo_garantia_extendida,vigencia_garantia,tipo_assistencia_tecnica,valor_garantia,quantidade,preco_unitario,valor_desconto,aliquota_tributacao,garantia_fabricante,IdEntrega,IdMoventra,OrigemDaVenda) values (@cod_loja,@cod_pedido,@cod_pedido_item,@cod_mercadoria,@cod_vendedor,getdate(),getdate(),@controle,0,0,0,0,0,0,@quantidade,@preco_unitario,0,0,0,@IdEntrega,@IdMoventra,@OrigemDaVenda)"
                                        cmm2.Parameters.Clear()
                                        cmm2.Parameters.Add("@cod_loja", SqlDbType.Int).Value = NumVmx
                                        cmm2.Parameters.Add("@cod_pedido", SqlDbType.Int).Value = crt.CARTAO
                                        cmm2.Parameters.Add("@cod_pedido_item", SqlDbType.Int).Value = 1 + iSeq
                                        If LA.Barras.Trim.Length > 0 Then
                                            cmm2.Parameters.Add("@cod_mercadoria", SqlDbType.VarChar).Value = ColocaZero(Trim(LA.Barras), 17)
                                        Else
                                            cmm2.Parameters.Add("@cod_mercadoria", SqlDbType.VarChar).Value = ColocaZero(Trim(LA.PRODUTO), 17)
                                        End If
                                        cmm2.Parameters.Add("@cod_vendedor", SqlDbType.Int).Value = mCint(Operador, 0)
                                        cmm2.Parameters.Add("@controle", SqlDbType.VarChar).Value = "000"
                                        cmm2.Parameters.Add("@quantidade", SqlDbType.Decimal).Value = LA.QUANT
                                        cmm2.Parameters.Add("@preco_unitario", SqlDbType.Decimal).Value = LA.VALOR
                                        cmm2.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = LA.id_entrega
                                        cmm2.Parameters.Add("@IdMoventra", SqlDbType.Int).Value = LA.IdMoventra
                                        cmm2.Parameters.Add("@OrigemDaVenda", SqlDbType.Char).Value = vmx_moeda
                                        cmm2.ExecuteNonQuery()
                                    Else
                                        dr2.Close()
                                        ' With no header yet, one is inserted with situacao 2 and
                                        ' IdEntrega, and this item becomes item 1. Because 2 is
                                        ' neither 3 nor 4, the next MovEntra in the loop finds
                                        ' this header inside the same cmm2 transaction and appends
                                        ' to it, so three items get numbers 1, 2 and 3.
                                        cmm2.CommandText = "Insert into vmx_pedido (Cod_loja,cod_funcionario_liberador,cod_pedido,cod_loja_saida_mercadoria,data_pedido,entrega,termo_encomenda,nome_cliente,cnpj,inscricao_estadual,codigo_cliente,situacao,presente,data_cadastro,forma_geracao_pedido,cod_vendedor,data_ultima_alteracao,controle,valor_desconto,taxa_entrega,IdEntrega,PgtoOnLine) Values (@Cod_loja,0,@cod_pedido,@cod_loja_saida_mercadoria,getdate(),'0','00000',@nome_cliente,'000000000000000','0000000000000000','0000000000000000',2,0,getdate(),1,0,getdate(),'000',@valor_desconto,@taxa_entrega,@IdEntrega,@PgtoOnLine)"
                                        cmm2.Parameters.Clear()
                                        cmm2.Parameters.Add("@Cod_loja", SqlDbType.Int).Value = NumVmx
                                        cmm2.Parameters.Add("@cod_pedido", SqlDbType.Int).Value = crt.CARTAO
                                        cmm2.Parameters.Add("@cod_loja_saida_mercadoria", SqlDbType.Int).Value = NumVmx
                                        cmm2.Parameters.Add("@nome_cliente", SqlDbType.VarChar).Value = ColocaZero(Now.Day.ToString.Trim, 2) & ColocaZero(Now.Month.ToString.Trim, 2) & Microsoft.VisualBasic.Right(ColocaZero(Now.Year.ToString.Trim, 4), 2) & "PEDTEC"
                                        ' Discount and delivery fee each sum two Entrega fields.
                                        ' For example, DESCONTO 4 plus DescontoDadoPelaPlataforma
                                        ' 6 gives 10, and TARIFA 5 plus TaxaBigEntrega 2 gives 7.
                                        ' The rebuild branch uses the same sums.
                                        cmm2.Parameters.Add("@valor_desconto", SqlDbType.Decimal).Value = ent.DESCONTO + ent.DescontoDadoPelaPlataforma
                                        cmm2.Parameters.Add("@taxa_entrega", SqlDbType.Decimal).Value = ent.TARIFA + ent.TaxaBigEntrega
                                        cmm2.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = ent.IDENTREGA
                                        cmm2.Parameters.Add("@PgtoOnLine", SqlDbType.Char).Value = ent.SITUACAOPGTO
                                        cmm2.ExecuteNonQuery()
                                        cmm2.CommandText = "insert into vmx_pedido_item(cod_loja,cod_pedido,cod_pedido_item,cod_mercadoria,cod_vendedor,data_cadastro,data_ultima_alteracao,controle,cod_departamento,cod_tributacao,grupo_garantia_extendida, vigencia_garantia,tipo_assistencia_tecnica,valor_garantia,quantidade,preco_unitario,valor_desconto,aliquota_tributacao,garantia_fabricante,IdEntrega,IdMoventra,OrigemDaVenda) values(@cod_loja,@cod_pedido,@cod_pedido_item,@cod_mercadoria,@cod_vendedor,getdate(),getdate(),@controle,0,0,0,0,0,0,@quantidade,@preco_unitario,0,0,0,@IdEntrega,@IdMoventra,@OrigemDaVenda)"
                                        cmm2.Parameters.Clear()
                                        cmm2.Parameters.Add("@cod_loja", SqlDbType.Int).Value = NumVmx
                                        cmm2.Parameters.Add("@cod_pedido", SqlDbType.Int).Value = crt.CARTAO
                                        cmm2.Parameters.Add("@cod_pedido_item", SqlDbType.Int).Value = 1
                                        If LA.Barras.Trim.Length > 0 Then
                                            cmm2.Parameters.Add("@cod_mercadoria", SqlDbType.VarChar).Value = ColocaZero(Trim(LA.Barras), 17)
                                        Else
                                            cmm2.Parameters.Add("@cod_mercadoria", SqlDbType.VarChar).Value = ColocaZero(Trim(LA.PRODUTO), 17)
                                        End If
                                        cmm2.Parameters.Add("@cod_vendedor", SqlDbType.Int).Value = mCint(Operador, 0)
                                        cmm2.Parameters.Add("@controle", SqlDbType.VarChar).Value = "000"
                                        cmm2.Parameters.Add("@quantidade", SqlDbType.Decimal).Value = LA.QUANT
                                        cmm2.Parameters.Add("@preco_unitario", SqlDbType.Decimal).Value = LA.VALOR
                                        cmm2.Parameters.Add("@IdEntrega", SqlDbType.Int).Value = LA.id_entrega
                                        cmm2.Parameters.Add("@IdMoventra", SqlDbType.Int).Value = LA.IdMoventra
                                        cmm2.Parameters.Add("@OrigemDaVenda", SqlDbType.Char).Value = vmx_moeda
                                        cmm2.ExecuteNonQuery()
                                    End If
                                End Using

                                ' The Termin1 row copies the MovEntra item. It takes the card plus
                                ' its sequence in four positions as CARTAO, the integer table
                                ' number as MESA, no dependent and an empty CANCELA.
                                Dim NovoTermin1 As New Termin1
                                With NovoTermin1
                                    .aplicacao = LA.Aplicacao
                                    .CANCELA = ""
                                    .CARTAO = crt.CARTAO & ColocaEspaco(crt.SEQUENCIA.ToString.Trim, 4)
                                    .CODLOJA = LA.CODLOJA
                                    .COMBO = LA.COMBO
                                    .COMISSAO = crt.COMISSAO
                                    .COZA = LA.COZA
                                    .COZB = LA.COZB
                                    .COZC = LA.COZC
                                    .DATAC = LA.DATAC.ToShortDateString
                                    .DEPART = LA.DEPART
                                    .DEPENDE = 0
                                    .fidelizado = LA.FIDELIZADO
                                    .FISCAL = LA.FISCAL
                                    .FUNCIONAP = LA.FUNCIONAP
                                    .FUNCIONAR = LA.FUNCIONAR
                                    .GRUPO = LA.GRUPO
                                    .HORA = LA.HORA
                                    .HORAF = LA.HORAF
                                    .HORAI = LA.HORAI
                                    .IDCOMBO = LA.IDCOMBO
                                    .IMPRA = LA.IMPRA
                                    .IMPRB = LA.IMPRB
                                    .IMPRC = LA.IMPRC
                                    .IMPRESSE = LA.IMPRESSE
                                    .IMPRESSI = LA.IMPRESSI
                                    .IMPRESSO = LA.IMPRESSO
                                    .INDICEAGRU = LA.INDICEAGRU
                                    .MAIOR = LA.MAIOR
                                    .MAQUINO = LA.MAQUINO
                                    .MESA = Mesa
                                    .NOMEPROD = LA.NOMEPROD
                                    .NOMEVENDED = LA.NomeVended
                                    .OBS = LA.OBS
                                    .PROCESSADO = LA.PROCESSADO
                                    .PROD = LA.PRODUTO
                                    .QUANT = LA.QUANT
                                    .VALOBS = LA.VALOBS
                                    .VALOR = LA.VALOR
                                    .VALORREAL = LA.VALORREAL
                                    .WINVIDEO = LA.WINVIDEO
                                    ' The row is inserted on cmm, so the row itself, the Cartao
                                    ' situation update and the registr2 bump inside InsereTermin1
                                    ' all belong to the open transaction and are undone by its
                                    ' rollback. A return of 0 stops the loop at once.
                                    If .InsereTermin1(NovoTermin1, cmm, False) = 0 Then
                                        SucessoGravaTermin1 = False
                                        Exit For
                                    End If
                                End With

                            Next
                        End If
                        ' The closing steps run only when every item was inserted: mark the
                        ' entrega with Fase 5 and Tipo T, write a MOVIM entry, cancel its MovEntra
                        ' rows, then commit.
                        If SucessoGravaTermin1 Then
                            cmm.CommandText = "Update Entrega Set Fase='5',Obs='Transferido Para Mesa/Cartao',Tipo='T' Where IdEntrega=@IdEntrega"
                            cmm.Parameters.Clear()
                            cmm.Parameters.Add("@IdEntrega", SqlDbType.BigInt).Value = ent.IDENTREGA
                            If cmm.ExecuteNonQuery > 0 Then
                                ' The MOVIM row is selected from the entrega joined with Caixa
                                ' rows whose DataCaixa equals today's short date text under
                                ' DATEFORMAT DMY. With no Caixa for today no row is written, and
                                ' with several, one row per Caixa is written. The method continues
                                ' either way.
                                cmm.CommandText = "SET DATEFORMAT DMY INSERT INTO MOVIM(EMPRESA,datac,cartao,cancela,hora,valor,operad,funcionar,funcionap,cliente,IDCAIXA,CODLOJA,NOMECLIENTE,ENDERECO,FONE,MOTIVO,idudata,APLICACAO,NOMEPC) SELECT '2','" & Now.ToShortDateString & "',A.Numero,'E','" & Mid(Now.ToShortTimeString, 1, 5) & "',A.Total,@Operador,@Operador,@Operador,A.cliente,B.IdCaixa,A.Codloja,A.NomCliente,A.ENDERECO,A.FONE,'Transformado em Lcto em Mesa/Cartão Consumo',0,'I','Integracao' from entrega A, Caixa B where A.numero = @Numero And B.DataCaixa='" & Now.ToShortDateString & "'"
                                cmm.Parameters.Clear()
                                cmm.Parameters.Add("@Operador", SqlDbType.VarChar).Value = Operador
                                ' MOVIM rows are found through the entrega's NUMERO, not its
                                ' IdEntrega.
                                cmm.Parameters.Add("@Numero", SqlDbType.BigInt).Value = ent.NUMERO
                                cmm.ExecuteNonQuery()

                                ' Every MovEntra of the entrega gets Cancela='C'. Each print flag
                                ' that is 'S' is turned back to 'N' and any other value is kept,
                                ' with IMPRESSI compared through IsNull so a null stays null. The
                                ' id is placed into the text from IDENTREGA.
                                cmm.CommandText = "update moventra set cancela = 'C',IMPRESSO = case when impresso = 'S' then 'N' else impresso end, impressoWinVideo = case when impressoWinVideo = 'S' then 'N' else impressoWinVideo end,IMPRESSE = case when impresse = 'S' then 'N' else impresse end, impresseWinVideo = case when impresseWinVideo = 'S' then 'N' else impresseWinVideo end, IMPRESSI = case when IsNull(impressi,'')='S' then 'N' else impressi end, funcionap = @Operador where id_entrega = " & Trim(ent.IDENTREGA)
                                cmm.Parameters.Clear()
                                cmm.Parameters.Add("@Operador", SqlDbType.VarChar).Value = Operador
                                cmm.ExecuteNonQuery()
                                ' cmm is committed before cmm2. cmm2 is committed only when Vmx is
                                ' set, NumVmx is non-blank and its connection is open. The two
                                ' commits are separate steps, so the first stands even if the
                                ' second then fails, and without those conditions cmm2's work is
                                ' never committed.
                                cmm.Transaction.Commit()
                                If Vmx Then
                                    If NumVmx.Length > 0 Then
                                        If Not cmm2.Connection Is Nothing Then
                                            If cmm2.Connection.State <> ConnectionState.Closed Then
                                                cmm2.Transaction.Commit()
                                            End If
                                        End If
                                    End If
                                End If
                                TransformaEntregaEmTermin1 = True
                            Else
                                MotivoErro = "Erro ao Atualizar Registro da Tabela Entrega"
                                ' Only cmm is rolled back on this path; cmm2's transaction is left
                                ' uncommitted until its connection closes in Finally.
                                cmm.Transaction.Rollback()
                                TransformaEntregaEmTermin1 = False
                            End If
                        Else
                            MotivoErro = "Erro ao Inserir Registro na Tabela TERMIN1"
                            cmm.Transaction.Rollback()
                            If Vmx Then
                                If NumVmx.Length > 0 Then
                                    If Not cmm2.Connection Is Nothing Then
                                        If cmm2.Connection.State <> ConnectionState.Closed Then
                                            cmm2.Transaction.Rollback()
                                        End If
                                    End If
                                End If
                            End If
                            TransformaEntregaEmTermin1 = False
                        End If
                    Else
                        MotivoErro = "Nenhuma Entrega em Condição Selecionada/Cartão de Consumo Invalido"
                        ' This rollback undoes the Mesa assignment, the only write made so far on
                        ' this path.
                        cmm.Transaction.Rollback()
                        If Vmx Then
                            If NumVmx.Length > 0 Then
                                If Not cmm2.Connection Is Nothing Then
                                    If cmm2.Connection.State <> ConnectionState.Closed Then
                                        cmm2.Transaction.Rollback()
                                    End If
                                End If
                            End If
                        End If
                        TransformaEntregaEmTermin1 = False
                    End If
                Else
                    MotivoErro = "Atribuição de Mesa/Cartao na Entrega Falhou"
                    TransformaEntregaEmTermin1 = False
                End If
            Else
                ' Zero or negative ids land here before any transaction exists, with the same
                ' message as the failed tab check above.
                MotivoErro = "Nenhuma Entrega em Condição Selecionada/Cartão de Consumo Invalido"
                TransformaEntregaEmTermin1 = False
            End If
        Catch ex As Exception
            ' Rollback runs only when the transactions were begun, that is, when both ids are
            ' positive. The error is then logged with the full exception text and rethrown as a
            ' plain Exception with the original message.
            If IdEntrega > 0 And Mesa > 0 Then If Not cmm Is Nothing Then If cmm.Connection.State <> ConnectionState.Closed Then cmm.Transaction.Rollback()
            If IdEntrega > 0 And Mesa > 0 Then If Not cmm2 Is Nothing Then If Not cmm2.Connection Is Nothing Then If IdEntrega > 0 And Mesa > 0 Then If cmm2.Connection.State <> ConnectionState.Closed Then cmm2.Transaction.Rollback()
            Dim TextoExcept As String = ex.ToString
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "TransformaEntregaEmTermin1", 1, "Exception", " ", "Exception - Catch - " & TextoExcept, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New Exception(ex.Message)
        Finally
            ' Both connections are closed here on every path, whether the method succeeds, returns
            ' False or throws.
            If Not cmm Is Nothing Then If cmm.Connection.State <> ConnectionState.Closed Then cmm.Connection.Close()
            If Not cmm2 Is Nothing Then If cmm2.Connection.State <> ConnectionState.Closed Then cmm2.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Inserts XTermin1 and returns the new IdTermin1, or 0 when no positive id comes back. Without
    ''' a command it opens its own connection and later closes it. With a command it runs on the
    ''' caller's connection and transaction and leaves them open, which is how
    ''' TransformaEntregaEmTermin1 keeps all its inserts in one transaction.
    ''' </summary>
    Public Function InsereTermin1(XTermin1 As Termin1, Optional ByVal cmd As SqlCommand = Nothing, Optional ByVal GravarIdLanctoAppIntegracaoComIdTermin1 As Boolean = False) As Long
        Dim bLocal As Boolean = False
        Try
            If cmd Is Nothing Then 'se a connection nao foi passada
                cmd = New SqlCommand
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                bLocal = True
            End If
            ' The batch ends with Select Scope_Identity, so one ExecuteScalar both inserts the row
            ' and returns its id. Scope_Identity reports the identity from this scope only, so a
            ' trigger inserting into another table does not change it.
            cmd.CommandText = "Set DateFormat DMY Insert Into Termin1(CARTAO,PROD,CANCELA,QUANT,VALOR,TIPO,FUNCIONAR,DATAC,DESCONTO,MAQUINO,DEPENDE,HORA,VINCULO,PROCESSADO,IMPRESSO,OBS,NOMEPROD,NOMEVENDED,MAIOR,COMISSAO,IMPRA,IMPRB,IMPRC,COZA,COZB,COZC,VALORREAL,FISCAL,DEPART,NroImpressao,GRUPO,BARRA,ALIQICMS,FINALIDADE,USOIMP1,USOIMP2,WINVIDEO,MESA,VALOBS,PROMOC1,QTDERESTPROMOC1,TRANSFERIDO,DIASLOCACAO,CODLOJA,IMPRESSE,fidelizado,aplicacao,display,obsgeral,COMBO,IDCOMBO,idOpcaoCombo,IMPRESSI,IdLanctoAppIntegracao,TransferidoAPIOiMenu,IdAppIntegracaoMesaOiMenu) VALUES (@CARTAO,@PROD,@CANCELA,@QUANT,@VALOR,@TIPO,@FUNCIONAR,GETDATE(),@DESCONTO,@MAQUINO,@DEPENDE,@HORA,@VINCULO,@PROCESSADO,@IMPRESSO,@OBS,@NOMEPROD,@NOMEVENDED,@MAIOR,@COMISSAO,@IMPRA,@IMPRB,@IMPRC,@COZA,@COZB,@COZC,@VALORREAL,@FISCAL,@DEPART,@NroImpressao,@GRUPO,@BARRA,@ALIQICMS,@FINALIDADE,@USOIMP1,@USOIMP2,@WINVIDEO,@MESA,@VALOBS,@PROMOC1,@QTDERESTPROMOC1,@TRANSFERIDO,@DIASLOCACAO,@CODLOJA,@IMPRESSE,@fidelizado,@aplicacao,@display,@obsgeral,@COMBO,@IDCOMBO,@idOpcaoCombo,@IMPRESSI,@IdLanctoAppIntegracao,@TransferidoAPIOiMenu,@IdAppIntegracaoMesaOiMenu); Select Scope_Identity()"
            cmd.Parameters.Clear()
            With cmd.Parameters
                .Add("@CARTAO", SqlDbType.Char).Value = mCstr(XTermin1.CARTAO)
                .Add("@PROD", SqlDbType.Int).Value = mCint(XTermin1.PROD, 0)
                .Add("@CANCELA", SqlDbType.Char).Value = mCstr(XTermin1.CANCELA)
                .Add("@QUANT", SqlDbType.Decimal).Value = mCdec(XTermin1.QUANT)
                .Add("@VALOR", SqlDbType.Decimal).Value = mCdec(XTermin1.VALOR)
                .Add("@TIPO", SqlDbType.Char).Value = mCstr(XTermin1.TIPO)
                .Add("@FUNCIONAR", SqlDbType.Char).Value = mCstr(XTermin1.FUNCIONAR)
                .Add("@DESCONTO", SqlDbType.Char).Value = mCstr(XTermin1.DESCONTO)
                .Add("@MAQUINO", SqlDbType.Char).Value = mCstr(XTermin1.MAQUINO)
                .Add("@DEPENDE", SqlDbType.Int).Value = mCint(XTermin1.DEPENDE, 0)
                .Add("@HORA", SqlDbType.Char).Value = mCstr(XTermin1.HORA)
                .Add("@VINCULO", SqlDbType.Char).Value = mCstr(XTermin1.Vinculo)
                .Add("@PROCESSADO", SqlDbType.Char).Value = mCstr(XTermin1.PROCESSADO)
                .Add("@IMPRESSO", SqlDbType.Char).Value = mCstr(XTermin1.IMPRESSO)
                ' Text is cut before sending: OBS is trimmed and then kept to 600 characters,
                ' NOMEPROD and NOMEVENDED to 50, and obsgeral to 60 further down.
                .Add("@OBS", SqlDbType.Char).Value = Mid(mCstr(XTermin1.OBS).Trim, 1, 600).Trim()
                .Add("@NOMEPROD", SqlDbType.Char).Value = Mid(mCstr(XTermin1.NOMEPROD), 1, 50)
                .Add("@NOMEVENDED", SqlDbType.Char).Value = Mid(mCstr(XTermin1.NOMEVENDED), 1, 50)
                .Add("@MAIOR", SqlDbType.Char).Value = mCstr(XTermin1.MAIOR)
                .Add("@COMISSAO", SqlDbType.Char).Value = mCstr(XTermin1.COMISSAO)
                .Add("@IMPRA", SqlDbType.Char).Value = mCstr(XTermin1.IMPRA)
                .Add("@IMPRB", SqlDbType.Char).Value = mCstr(XTermin1.IMPRB)
                .Add("@IMPRC", SqlDbType.Char).Value = mCstr(XTermin1.IMPRC)
                .Add("@COZA", SqlDbType.Char).Value = mCstr(XTermin1.COZA)
                .Add("@COZB", SqlDbType.Char).Value = mCstr(XTermin1.COZB)
                .Add("@COZC", SqlDbType.Char).Value = mCstr(XTermin1.COZC)
                .Add("@VALORREAL", SqlDbType.Decimal).Value = mCdec(XTermin1.VALORREAL)
                .Add("@FISCAL", SqlDbType.Char).Value = mCstr(XTermin1.FISCAL)
                .Add("@DEPART", SqlDbType.Char).Value = mCstr(XTermin1.DEPART)
                .Add("@NroImpressao", SqlDbType.Int).Value = mCint(XTermin1.NroImpressao, 0)
                .Add("@GRUPO", SqlDbType.Char).Value = mCstr(XTermin1.GRUPO)
                .Add("@BARRA", SqlDbType.Char).Value = mCstr(XTermin1.BARRA)
                .Add("@ALIQICMS", SqlDbType.Decimal).Value = mCdec(XTermin1.ALIQICMS)
                .Add("@FINALIDADE", SqlDbType.Char).Value = mCstr(XTermin1.FINALIDADE)
                .Add("@USOIMP1", SqlDbType.Char).Value = mCstr(XTermin1.USOIMP1)
                .Add("@USOIMP2", SqlDbType.Char).Value = mCstr(XTermin1.USOIMP2)
                .Add("@WINVIDEO", SqlDbType.Char).Value = mCstr(XTermin1.WINVIDEO)
                ' Numeric columns go through mCint or mCdec with their fallback, so a value those
                ' helpers cannot convert is sent as their default rather than raising an error
                ' here.
                .Add("@MESA", SqlDbType.Int).Value = mCint(XTermin1.MESA, 0)
                .Add("@VALOBS", SqlDbType.Decimal).Value = mCdec(XTermin1.VALOBS)
                .Add("@PROMOC1", SqlDbType.Char).Value = mCstr(XTermin1.PROMOC1)
                .Add("@QTDERESTPROMOC1", SqlDbType.Decimal).Value = mCdec(XTermin1.QTDERESTPROMOC1)
                .Add("@TRANSFERIDO", SqlDbType.Char).Value = mCstr(XTermin1.TRANSFERIDO)
                .Add("@DIASLOCACAO", SqlDbType.Int).Value = mCint(XTermin1.DIASLOCACAO, 0)
                .Add("@CODLOJA", SqlDbType.Int).Value = mCint(XTermin1.CODLOJA, 0)
                .Add("@IMPRESSE", SqlDbType.Char).Value = mCstr(XTermin1.IMPRESSE)
                .Add("@fidelizado", SqlDbType.Decimal).Value = mCdec(XTermin1.fidelizado)
                .Add("@aplicacao", SqlDbType.Char).Value = "I"
                .Add("@display", SqlDbType.Int).Value = mCint(XTermin1.display, 0)
                .Add("@obsgeral", SqlDbType.Char).Value = Mid(mCstr(XTermin1.obsgeral), 1, 60)
                .Add("@COMBO", SqlDbType.Char).Value = mCstr(XTermin1.COMBO)
                .Add("@IDCOMBO", SqlDbType.Int).Value = mCint(XTermin1.IDCOMBO, 0)
                .Add("@idOpcaoCombo", SqlDbType.Int).Value = mCint(XTermin1.idOpcaoCombo, 0)
                .Add("@IMPRESSI", SqlDbType.Char).Value = mCstr(XTermin1.IMPRESSI)
                .Add("@IdLanctoAppIntegracao", SqlDbType.VarChar).Value = mCstr(XTermin1.IdLanctoAppIntegracao)
                .Add("@TransferidoAPIOiMenu", SqlDbType.Char).Value = mCstr(XTermin1.TransferidoAPIOiMenu)
                .Add("@IdAppIntegracaoMesaOiMenu", SqlDbType.VarChar).Value = mCstr(XTermin1.IdAppIntegracaoMesaOiMenu)
            End With
            Dim Retorno As Integer = CInt(cmd.ExecuteScalar) 'ExecuteScalar retorna somente o valor, no caso o Id do registro inserido
            If Retorno > 0 Then
                ' Marks the card as used by its first four characters, then bumps Config.registr2.
                ' Both run on the same command, and so inside any transaction the caller passed
                ' in.
                cmd.CommandText = "Update Cartao Set Situac='U' Where Cartao=@Cartao"
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@Cartao", SqlDbType.VarChar).Value = Mid(mCstr(XTermin1.CARTAO), 1, 4)
                cmd.ExecuteNonQuery()
                cmd.CommandText = "update config set registr2 = registr2 + 1"
                cmd.ExecuteNonQuery()
                ' With the flag set, the row points IdLanctoAppIntegracao at itself. For example,
                ' a row inserted as 1234 gets IdLanctoAppIntegracao 1234, so ExcluiTermin1 can
                ' later cancel it by that id.
                If GravarIdLanctoAppIntegracaoComIdTermin1 Then
                    cmd.CommandText = "Update Termin1 Set IdLanctoAppIntegracao=@IdLanctoAppIntegracao Where IdTermin1=@IdTermin1"
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@IdLanctoAppIntegracao", SqlDbType.BigInt).Value = Retorno
                    cmd.Parameters.Add("@IdTermin1", SqlDbType.BigInt).Value = Retorno
                    cmd.ExecuteNonQuery()
                End If
                ' For a dependent, a DependenteCartao row is added only when none with a null or
                ' zero IdUData exists for the card and dependent. Repeated items for the same
                ' dependent therefore create only one row.
                If mCint(XTermin1.DEPENDE, 0) > 0 Then
                    cmd.CommandText = "Select IdDepCartao From DependenteCartao Where Cartao=@Cartao And Dependente=@Dependente And IsNull(IdUData,0)=0"
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@Cartao", SqlDbType.Int).Value = Mid(mCstr(XTermin1.CARTAO), 1, 4)
                    cmd.Parameters.Add("@Dependente", SqlDbType.Int).Value = mCint(XTermin1.DEPENDE, 0)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If Not dr.HasRows Then
                            ' The reader is closed before the insert because its connection cannot
                            ' run another statement while the reader is open.
                            dr.Close()
                            cmd.CommandText = "Set DateFormat DMY Insert Into DependenteCartao(Cartao,Dependente,Data,Tipo,Codloja) Values (@Cartao,@Dependente,GetDate(),'0',@Codloja)"
                            cmd.Parameters.Clear()
                            cmd.Parameters.Add("@Cartao", SqlDbType.Int).Value = Mid(mCstr(XTermin1.CARTAO), 1, 4)
                            cmd.Parameters.Add("@Dependente", SqlDbType.Int).Value = mCint(XTermin1.DEPENDE, 0)
                            ' Codloja comes from the shared VCodLoja, not from XTermin1.CODLOJA.
                            cmd.Parameters.Add("@Codloja", SqlDbType.Int).Value = VCodLoja
                            cmd.ExecuteNonQuery()
                        Else
                            dr.Close()
                        End If
                    End Using
                End If
                Return Retorno
            Else
                Return 0
            End If
        Catch ex As Exception
            Dim TextoExcept As String = ex.ToString
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "InsereTermin1", 1, "Exception", " ", "Exception - Catch - " & TextoExcept, "", "", "", "", "", "", "", "", "", "", "", "", "")
            Throw New Exception(ex.Message)
        Finally
            ' Only a connection opened here is closed; a caller's command stays open for its own
            ' commit or rollback.
            If bLocal Then cmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sets Cancela='C' on every row whose IdLanctoAppIntegracao equals Id, so several rows sharing
    ''' the id are all cancelled. True means at least one row changed. A blank Id or no match
    ''' returns False, the Boolean default, without error. Cancelled rows drop out of
    ''' RetornaListaTermin1 and, if already sent, show up in
    ''' RetornaListaTermin1CanceladosParaCancelarNoOiMenu.
    ''' </summary>
    Public Function ExcluiTermin1(Id As String) As Boolean
        Dim cmm As New SqlCommand
        Try
            ' A blank Id skips opening a connection entirely, which is why Finally checks
            ' Connection for Nothing.
            If Id.Trim.Length > 0 Then
                cmm.Connection = New SqlConnection(ConexaoTaltatix)
                cmm.Connection.Open()
                cmm.CommandText = "Update Termin1 Set Cancela='C' Where IdLanctoAppIntegracao=@IdLanctoAppIntegracao"
                cmm.Parameters.Clear()
                cmm.Parameters.Add("@IdLanctoAppIntegracao", SqlDbType.VarChar).Value = Id
                If cmm.ExecuteNonQuery > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cmm.Connection IsNot Nothing Then cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns non-cancelled rows with positive quantity, selected by one key checked in order.
    ''' IdLanctoAppIntegracao comes first, matched against IdAppIntegracaoMesaOiMenu when OiMenu is
    ''' True; then Mesa; then every row not yet transferred when LctosNaoIntegradosOiMenu is set.
    ''' With none of the three, no query runs and an empty list comes back.
    ''' </summary>
    Public Function RetornaListaTermin1(IdLanctoAppIntegracao As String, Optional ByVal Mesa As String = "", Optional ByVal cmd As SqlCommand = Nothing, Optional LctosNaoIntegradosOiMenu As Boolean = False, Optional OiMenu As Boolean = False) As List(Of Termin1)
        Dim bLocal As Boolean = False
        Dim bLocal2 As Boolean = False
        Dim LctoTermin1 As New List(Of Termin1)
        Try
            ' A missing command, or one whose connection is not open, gets a fresh connection
            ' assigned. bLocal then makes Finally close only that connection.
            If cmd Is Nothing Then 'se a connection nao foi passada
                cmd = New SqlCommand
                bLocal2 = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    bLocal2 = True
                End If
            End If

            If bLocal2 Then
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                bLocal = True
            End If
            If IdLanctoAppIntegracao.Trim.Length > 0 Or Mesa.Trim.Length > 0 Or LctosNaoIntegradosOiMenu Then
                If IdLanctoAppIntegracao.Trim.Length > 0 Then
                    If OiMenu Then
                        ' Both IdLanctoAppIntegracao branches apply the same filters and differ
                        ' only in the column compared.
                        cmd.CommandText = "Set DateFormat DMY Select * From Termin1 Where IdAppIntegracaoMesaOiMenu=@IdLanctoAppIntegracao And IsNull(Cancela,'')<>'C' And quant>0 And INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR')"
                    Else
                        cmd.CommandText = "Set DateFormat DMY Select * From Termin1 Where IdLanctoAppIntegracao=@IdLanctoAppIntegracao And IsNull(Cancela,'')<>'C' And quant>0 And INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR')"
                    End If
                Else
                    If Mesa.Trim.Length > 0 Then
                        ' The Mesa query joins Cartao on card plus sequence right-aligned in four
                        ' spaces, so it returns only rows of the card's current sequence, and the
                        ' Termin1 MESA column must also equal the number.
                        cmd.CommandText = "Set DateFormat DMY Select A.* From Termin1 A Inner Join Cartao B On (A.Cartao=B.Cartao+Right(Space(4) + LTrim(RTrim(Convert(VarChar(4),B.Sequencia))),4)) Where B.Cartao=@Cartao And IsNull(Cancela,'')<>'C' And Quant>0 And INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR') And Mesa=@Mesa"
                    ElseIf LctosNaoIntegradosOiMenu Then
                        ' This branch is not limited to one card. It returns every untransferred
                        ' row across all cards that satisfies the join.
                        cmd.CommandText = "Set DateFormat DMY Select A.* From Termin1 A Inner Join Cartao B On (A.Cartao=B.Cartao+Right(Space(4) + LTrim(RTrim(Convert(VarChar(4),B.Sequencia))),4)) Where IsNull(A.TransferidoAPIOiMenu,'')<>'S' And IsNull(A.Cancela,'')<>'C' And A.Quant>0 And A.INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR')"
                    End If
                End If

                ' All three parameters are sent whatever branch was chosen, and the query text
                ' uses only the ones it names. @Mesa is mCint(Mesa,0), so a non-numeric Mesa is
                ' compared as 0.
                cmd.Parameters.Clear()
                With cmd.Parameters
                    .Add("@IdLanctoAppIntegracao", SqlDbType.Char).Value = (mCstr(IdLanctoAppIntegracao))
                    .Add("@Cartao", SqlDbType.Char).Value = (ColocaEspaco(mCstr(Mesa), 4)) '4 posicoes, como o Cartao grava
                    .Add("@Mesa", SqlDbType.Int).Value = (mCint(Mesa, 0))
                End With
                Using dr As SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        Do While dr.Read
                            ' Each row is mapped to a new Termin1. IdTermin1 goes through mCint,
                            ' DATAC is read back as text, and columns not mapped here keep their
                            ' defaults.
                            Dim tt As New Termin1
                            tt.ALIQICMS = mCdec(dr("AliqIcms"))
                            tt.aplicacao = mCstr(dr("Aplicacao"))
                            tt.BARRA = mCstr(dr("Barra"))
                            tt.CANCELA = mCstr(dr("Cancela"))
                            tt.CARTAO = mCstr(dr("Cartao"))
                            tt.CODLOJA = mCint(dr("Codloja"), 0)
                            tt.COMBO = mCstr(dr("Combo"))
                            tt.COMISSAO = mCstr(dr("Comissao"))
                            tt.COZA = mCstr(dr("CozA"))
                            tt.COZB = mCstr(dr("CozB"))
                            tt.COZC = mCstr(dr("CozC"))
                            tt.DATAC = mCstr(dr("DataC"))
                            tt.DEPART = mCstr(dr("Depart"))
                            tt.DEPENDE = mCint(dr("Depende"), 0)
                            tt.DESCONTO = mCstr(dr("Desconto"))
                            tt.DIASLOCACAO = mCint(dr("DiasLocacao"), 0)
                            tt.display = mCstr(dr("Display"))
                            tt.fidelizado = mCdec(dr("Fidelizado"))
                            tt.FINALIDADE = mCstr(dr("Finalidade"))
                            tt.FISCAL = mCstr(dr("Fiscal"))
                            tt.FUNCIONAP = mCstr(dr("Funcionap"))
                            tt.FUNCIONAR = mCstr(dr("Funcionar"))
                            tt.GRUPO = mCstr(dr("Grupo"))
                            tt.HORA = mCstr(dr("Hora"))
                            tt.HORAF = mCstr(dr("Horaf"))
                            tt.HORAI = mCstr(dr("HoraI"))
                            tt.IDCOMBO = mCint(dr("IdCombo"), 0)
                            tt.IdLanctoAppIntegracao = mCstr(dr("IdLanctoAppIntegracao"))
                            tt.idOpcaoCombo = mCint(dr("IdOpcaoCombo"), 0)
                            tt.IdTermin1 = mCint(dr("IdTermin1"), 0)
                            tt.IMPRA = mCstr(dr("ImprA"))
                            tt.IMPRB = mCstr(dr("ImprB"))
                            tt.IMPRC = mCstr(dr("ImprC"))
                            tt.IMPRESSE = mCstr(dr("IMPRESSE"))
                            tt.IMPRESSO = mCstr(dr("IMPRESSO"))
                            tt.IMPRESSI = mCstr(dr("IMPRESSI"))
                            tt.INDICEAGRU = mCstr(dr("IndiceAgru"))
                            tt.MAIOR = mCstr(dr("Maior"))
                            tt.MAQUINO = mCstr(dr("Maquino"))
                            tt.MESA = mCint(dr("Mesa"), 0)
                            tt.NOMEPROD = mCstr(dr("NomeProd"))
                            tt.NOMEVENDED = mCstr(dr("NomeVended"))
                            tt.NroImpressao = mCstr(dr("NroImpressao"))
                            tt.OBS = mCstr(dr("Obs"))
                            tt.obsgeral = mCstr(dr("ObsGeral"))
                            tt.PROCESSADO = mCstr(dr("Processado"))
                            tt.PROD = mCint(dr("Prod"), 0)
                            tt.PROMOC1 = mCstr(dr("Promoc1"))
                            tt.QTDERESTPROMOC1 = mCdec(dr("QTDERESTPROMOC1"))
                            tt.QUANT = mCdec(dr("Quant"))
                            tt.TIPO = mCstr(dr("Tipo"))
                            tt.TRANSFERIDO = mCstr(dr("Transferido"))
                            tt.USOIMP1 = mCstr(dr("UsoImp1"))
                            tt.USOIMP2 = mCstr(dr("UsoImp2"))
                            tt.VALOBS = mCdec(dr("ValObs"))
                            tt.VALOR = mCdec(dr("Valor"))
                            tt.VALORREAL = mCdec(dr("ValorReal"))
                            tt.Vinculo = mCstr(dr("Vinculo"))
                            tt.WINVIDEO = mCstr(dr("WinVideo"))
                            tt.TransferidoAPIOiMenu = mCstr(dr("TransferidoAPIOiMenu"))
                            LctoTermin1.Add(tt)
                        Loop
                    End If
                End Using
            End If
            Return LctoTermin1
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If bLocal Then cmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Records that a row was sent by setting TransferidoAPIOiMenu='S' and storing idOiMenu in
    ''' IdLanctoAppIntegracao, replacing any id already there. The row then leaves
    ''' RetornaListaTermin1ParaLancarNoOiMenu, and ExcluiTermin1 can cancel it by idOiMenu. True
    ''' comes back only when a row changed; a non-positive IdTermin1 or no match returns nothing.
    ''' </summary>
    Public Function AlteraTermin1ComIDOiMenu(IdTermin1 As Long, idOiMenu As String)
        Dim cmm As New SqlCommand
        Try
            If IdTermin1 > 0 Then
                cmm.Connection = New SqlConnection(ConexaoTaltatix)
                cmm.Connection.Open()

                cmm.CommandText = "Update Termin1 Set TransferidoAPIOiMenu='S', IdLanctoAppIntegracao=@IdLanctoAppIntegracao Where IdTermin1=@IdTermin1"
                cmm.Parameters.Clear()
                cmm.Parameters.Add("@IdTermin1", SqlDbType.Int).Value = IdTermin1
                cmm.Parameters.Add("@IdLanctoAppIntegracao", SqlDbType.VarChar).Value = idOiMenu
                If cmm.ExecuteNonQuery > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cmm.Connection IsNot Nothing Then cmm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns every non-cancelled row with positive quantity whose TransferidoAPIOiMenu and
    ''' TransferidoCancelamentoAPIOiMenu are both not 'S', across all cards, since this query has no
    ''' join or card filter. Connection handling follows RetornaListaTermin1: a caller's open
    ''' connection is used and left open.
    ''' </summary>
    Public Function RetornaListaTermin1ParaLancarNoOiMenu(Optional ByVal Mesa As String = "", Optional ByVal cmd As SqlCommand = Nothing) As List(Of Termin1)
        Dim bLocal As Boolean = False
        Dim bLocal2 As Boolean = False
        Dim LctoTermin1 As New List(Of Termin1)
        Try
            If cmd Is Nothing Then 'se a connection nao foi passada
                cmd = New SqlCommand
                bLocal2 = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    bLocal2 = True
                End If
            End If

            If bLocal2 Then
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                bLocal = True
            End If

            ' IsNull turns null flags into '', so rows that were never marked count as pending.
            cmd.CommandText = "Set DateFormat DMY Select A.* From Termin1 A Where IsNull(A.TransferidoAPIOiMenu,'')<>'S' And IsNull(A.TransferidoCancelamentoAPIOiMenu,'')<>'S' And IsNull(A.Cancela,'')<>'C' And A.Quant>0 And A.INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR')"
            Using dr As SqlDataReader = cmd.ExecuteReader
                If dr.HasRows Then
                    Do While dr.Read
                        Dim tt As New Termin1
                        tt.ALIQICMS = mCdec(dr("AliqIcms"))
                        tt.aplicacao = mCstr(dr("Aplicacao"))
                        tt.BARRA = mCstr(dr("Barra"))
                        tt.CANCELA = mCstr(dr("Cancela"))
                        tt.CARTAO = mCstr(dr("Cartao"))
                        tt.CODLOJA = mCint(dr("Codloja"), 0)
                        tt.COMBO = mCstr(dr("Combo"))
                        tt.COMISSAO = mCstr(dr("Comissao"))
                        tt.COZA = mCstr(dr("CozA"))
                        tt.COZB = mCstr(dr("CozB"))
                        tt.COZC = mCstr(dr("CozC"))
                        tt.DATAC = mCstr(dr("DataC"))
                        tt.DEPART = mCstr(dr("Depart"))
                        tt.DEPENDE = mCint(dr("Depende"), 0)
                        tt.DESCONTO = mCstr(dr("Desconto"))
                        tt.DIASLOCACAO = mCint(dr("DiasLocacao"), 0)
                        tt.display = mCstr(dr("Display"))
                        tt.fidelizado = mCdec(dr("Fidelizado"))
                        tt.FINALIDADE = mCstr(dr("Finalidade"))
                        tt.FISCAL = mCstr(dr("Fiscal"))
                        tt.FUNCIONAP = mCstr(dr("Funcionap"))
                        tt.FUNCIONAR = mCstr(dr("Funcionar"))
                        tt.GRUPO = mCstr(dr("Grupo"))
                        tt.HORA = mCstr(dr("Hora"))
                        tt.HORAF = mCstr(dr("Horaf"))
                        tt.HORAI = mCstr(dr("HoraI"))
                        tt.IDCOMBO = mCint(dr("IdCombo"), 0)
                        tt.IdLanctoAppIntegracao = mCstr(dr("IdLanctoAppIntegracao"))
                        tt.idOpcaoCombo = mCint(dr("IdOpcaoCombo"), 0)
                        tt.IdTermin1 = mCint(dr("IdTermin1"), 0)
                        tt.IMPRA = mCstr(dr("ImprA"))
                        tt.IMPRB = mCstr(dr("ImprB"))
                        tt.IMPRC = mCstr(dr("ImprC"))
                        tt.IMPRESSE = mCstr(dr("IMPRESSE"))
                        tt.IMPRESSO = mCstr(dr("IMPRESSO"))
                        tt.IMPRESSI = mCstr(dr("IMPRESSI"))
                        tt.INDICEAGRU = mCstr(dr("IndiceAgru"))
                        tt.MAIOR = mCstr(dr("Maior"))
                        tt.MAQUINO = mCstr(dr("Maquino"))
                        tt.MESA = mCint(dr("Mesa"), 0)
                        tt.NOMEPROD = mCstr(dr("NomeProd"))
                        tt.NOMEVENDED = mCstr(dr("NomeVended"))
                        tt.NroImpressao = mCstr(dr("NroImpressao"))
                        tt.OBS = mCstr(dr("Obs"))
                        tt.obsgeral = mCstr(dr("ObsGeral"))
                        tt.PROCESSADO = mCstr(dr("Processado"))
                        tt.PROD = mCint(dr("Prod"), 0)
                        tt.PROMOC1 = mCstr(dr("Promoc1"))
                        tt.QTDERESTPROMOC1 = mCdec(dr("QTDERESTPROMOC1"))
                        tt.QUANT = mCdec(dr("Quant"))
                        tt.TIPO = mCstr(dr("Tipo"))
                        tt.TRANSFERIDO = mCstr(dr("Transferido"))
                        tt.USOIMP1 = mCstr(dr("UsoImp1"))
                        tt.USOIMP2 = mCstr(dr("UsoImp2"))
                        tt.VALOBS = mCdec(dr("ValObs"))
                        tt.VALOR = mCdec(dr("Valor"))
                        tt.VALORREAL = mCdec(dr("ValorReal"))
                        tt.Vinculo = mCstr(dr("Vinculo"))
                        tt.WINVIDEO = mCstr(dr("WinVideo"))
                        tt.TransferidoAPIOiMenu = mCstr(dr("TransferidoAPIOiMenu"))
                        LctoTermin1.Add(tt)
                    Loop
                End If
            End Using
            Return LctoTermin1
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If bLocal Then cmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns rows already sent, meaning TransferidoAPIOiMenu is 'S' and IdLanctoAppIntegracao is
    ''' non-blank, that have since been cancelled with Cancela='C' but whose cancellation is not yet
    ''' marked in TransferidoCancelamentoAPIOiMenu. The join with Cartao limits the result to rows
    ''' of each card's current sequence.
    ''' </summary>
    Public Function RetornaListaTermin1CanceladosParaCancelarNoOiMenu(Optional ByVal Mesa As String = "", Optional ByVal cmd As SqlCommand = Nothing) As List(Of Termin1)
        Dim bLocal As Boolean = False
        Dim bLocal2 As Boolean = False
        Dim LctoTermin1 As New List(Of Termin1)
        Try
            If cmd Is Nothing Then 'se a connection nao foi passada
                cmd = New SqlCommand
                bLocal2 = True
            Else
                If cmd.Connection.State <> ConnectionState.Open Then
                    bLocal2 = True
                End If
            End If

            If bLocal2 Then
                cmd.Connection = New SqlConnection(ConexaoTaltatix)
                cmd.Connection.Open()
                bLocal = True
            End If

            cmd.CommandText = "Set DateFormat DMY Select A.* From Termin1 A Inner Join Cartao B On (A.Cartao=B.Cartao+Right(Space(4) + LTrim(RTrim(Convert(VarChar(4),B.Sequencia))),4)) Where IsNull(A.TransferidoAPIOiMenu,'')='S' And Len(LTrim(RTrim(IsNull(IdLanctoAppIntegracao,''))))>0 And IsNull(A.TransferidoCancelamentoAPIOiMenu,'')<>'S' And IsNull(A.Cancela,'')='C' And A.Quant>0 And A.INDICEAGRU NOT IN ('CONT','ESTO','REPI','TROC','AVIS','BAIX','ENTR')"
            Using dr As SqlDataReader = cmd.ExecuteReader
                If dr.HasRows Then
                    Do While dr.Read
                        Dim tt As New Termin1
                        tt.ALIQICMS = mCdec(dr("AliqIcms"))
                        tt.aplicacao = mCstr(dr("Aplicacao"))
                        tt.BARRA = mCstr(dr("Barra"))
                        tt.CANCELA = mCstr(dr("Cancela"))
                        tt.CARTAO = mCstr(dr("Cartao"))
                        tt.CODLOJA = mCint(dr("Codloja"), 0)
                        tt.COMBO = mCstr(dr("Combo"))
                        tt.COMISSAO = mCstr(dr("Comissao"))
                        tt.COZA = mCstr(dr("CozA"))
                        tt.COZB = mCstr(dr("CozB"))
                        tt.COZC = mCstr(dr("CozC"))
                        tt.DATAC = mCstr(dr("DataC"))
                        tt.DEPART = mCstr(dr("Depart"))
                        tt.DEPENDE = mCint(dr("Depende"), 0)
                        tt.DESCONTO = mCstr(dr("Desconto"))
                        tt.DIASLOCACAO = mCint(dr("DiasLocacao"), 0)
                        tt.display = mCstr(dr("Display"))
                        tt.fidelizado = mCdec(dr("Fidelizado"))
                        tt.FINALIDADE = mCstr(dr("Finalidade"))
                        tt.FISCAL = mCstr(dr("Fiscal"))
                        tt.FUNCIONAP = mCstr(dr("Funcionap"))
                        tt.FUNCIONAR = mCstr(dr("Funcionar"))
                        tt.GRUPO = mCstr(dr("Grupo"))
                        tt.HORA = mCstr(dr("Hora"))
                        tt.HORAF = mCstr(dr("Horaf"))
                        tt.HORAI = mCstr(dr("HoraI"))
                        tt.IDCOMBO = mCint(dr("IdCombo"), 0)
                        tt.IdLanctoAppIntegracao = mCstr(dr("IdLanctoAppIntegracao"))
                        tt.idOpcaoCombo = mCint(dr("IdOpcaoCombo"), 0)
                        tt.IdTermin1 = mCint(dr("IdTermin1"), 0)
                        tt.IMPRA = mCstr(dr("ImprA"))
                        tt.IMPRB = mCstr(dr("ImprB"))
                        tt.IMPRC = mCstr(dr("ImprC"))
                        tt.IMPRESSE = mCstr(dr("IMPRESSE"))
                        tt.IMPRESSO = mCstr(dr("IMPRESSO"))
                        tt.IMPRESSI = mCstr(dr("IMPRESSI"))
                        tt.INDICEAGRU = mCstr(dr("IndiceAgru"))
                        tt.MAIOR = mCstr(dr("Maior"))
                        tt.MAQUINO = mCstr(dr("Maquino"))
                        tt.MESA = mCint(dr("Mesa"), 0)
                        tt.NOMEPROD = mCstr(dr("NomeProd"))
                        tt.NOMEVENDED = mCstr(dr("NomeVended"))
                        tt.NroImpressao = mCstr(dr("NroImpressao"))
                        tt.OBS = mCstr(dr("Obs"))
                        tt.obsgeral = mCstr(dr("ObsGeral"))
                        tt.PROCESSADO = mCstr(dr("Processado"))
                        tt.PROD = mCint(dr("Prod"), 0)
                        tt.PROMOC1 = mCstr(dr("Promoc1"))
                        tt.QTDERESTPROMOC1 = mCdec(dr("QTDERESTPROMOC1"))
                        tt.QUANT = mCdec(dr("Quant"))
                        tt.TIPO = mCstr(dr("Tipo"))
                        tt.TRANSFERIDO = mCstr(dr("Transferido"))
                        tt.USOIMP1 = mCstr(dr("UsoImp1"))
                        tt.USOIMP2 = mCstr(dr("UsoImp2"))
                        tt.VALOBS = mCdec(dr("ValObs"))
                        tt.VALOR = mCdec(dr("Valor"))
                        tt.VALORREAL = mCdec(dr("ValorReal"))
                        tt.Vinculo = mCstr(dr("Vinculo"))
                        tt.WINVIDEO = mCstr(dr("WinVideo"))
                        tt.TransferidoAPIOiMenu = mCstr(dr("TransferidoAPIOiMenu"))
                        LctoTermin1.Add(tt)
                    Loop
                End If
            End Using
            Return LctoTermin1
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If bLocal Then cmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Marks a row's cancellation as sent with TransferidoCancelamentoAPIOiMenu='S', which removes
    ''' it from both sync lists. It returns True when a row changed, and False for a non-positive id
    ''' or no match.
    ''' </summary>
    Public Function ExcluiTermin1ParaOiMenu(IdTermin1 As Long) As Boolean
        Dim cmm As New SqlCommand
        Try
            If IdTermin1 > 0 Then
                cmm.Connection = New SqlConnection(ConexaoTaltatix)
                cmm.Connection.Open()
                cmm.CommandText = "Update Termin1 Set TransferidoCancelamentoAPIOiMenu='S' Where IdTermin1=@IdTermin1"
                cmm.Parameters.Clear()
                cmm.Parameters.Add("@IdTermin1", SqlDbType.Int).Value = IdTermin1
                If cmm.ExecuteNonQuery > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cmm.Connection IsNot Nothing Then cmm.Connection.Close()
        End Try
    End Function

End Class
