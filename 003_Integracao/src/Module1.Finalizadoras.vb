Imports System.Management
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp

Partial Module Module1
    ''' <summary>
    ''' Returns the point of sale tender code for one platform payment, with Cod as the platform's
    ''' code and Tipo as the platform name. Found tickets return their own CodFinalizadora, newly
    ''' registered ones return 05, or 03 for an IFood benefit, and the fallback is 01 with CodTicket
    ''' "000". ValorDescontoGerado and FinalizadoraPagaOnLine are written only when a ticket row is
    ''' found, so callers must set them beforehand. For IFood, BeneficioPlataforma is both input and
    ''' output.
    ''' </summary>
    Public Function PegaCodigoFinalizadora(ByVal Cod As String, ByRef CodTicket As String, ByVal Tipo As String, ByVal ValorPgto As Double, ByRef ValorDescontoGerado As Double, ByRef FinalizadoraPagaOnLine As Boolean, Optional ByVal PgtoOnLine As String = "", Optional ByRef BeneficioPlataforma As String = "", Optional coupon_hash_Aiq_Fome As String = "", Optional NaoPegarFinalizadoraSeNaoExistir As Boolean = False) As String
        ' One command object serves the whole lookup: it carries the connection, the @Cod and
        ' @CouponHash parameters and whichever query text the Tipo branch sets. InsereTicket,
        ' called from inside some of the readers below, does not share it and opens its own
        ' connection instead.
        Dim cm As New SqlClient.SqlCommand

        Try
            ' The connection is opened before Cod and Tipo are examined. So even a call that ends
            ' in the fallback without querying, such as a blank code or an unlisted Tipo, opens
            ' and then closes a connection.
            cm.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cm.Connection.Open()

            ' A blank Cod goes straight to the fallback. The one exception is AiqFome, where a
            ' coupon hash alone is enough to enter the lookup.
            If Cod.Trim.Length > 0 Or (Tipo = "AiqFome" And coupon_hash_Aiq_Fome.Trim.Length > 0) Then
                ' The code is trimmed and upper-cased here and the column is trimmed and
                ' upper-cased in SQL, so matching ignores case and surrounding blanks. Most
                ' platforms then match with LIKE '%' + @Cod + '%', so a code of "PIX" also finds a
                ' row holding "PIX ONLINE", and any % or _ inside the code acts as a wildcard.
                cm.Parameters.AddWithValue("@Cod", Cod.Trim.ToUpper)
                ' The coupon hash is added for every platform, but only the AiqFome query refers
                ' to it. SQL Server ignores parameters that the command text does not use.
                cm.Parameters.AddWithValue("@CouponHash", coupon_hash_Aiq_Fome)

                ' Tipo is compared with fixed literals. A value spelled any other way, for example
                ' "I-Food", skips every platform branch, reaches the final Else and gets the
                ' fallback.
                If Tipo = "IFood" Then
                    ' The benefit test comes before the online test, so a benefit payment always
                    ' uses the benefit query, whatever PgtoOnLine holds.
                    If BeneficioPlataforma.Trim.Length > 0 Then
                        ' A benefit payment ignores Cod and always loads the ticket configured
                        ' with CodFinalizadora 03, Bairro TICKET and Nome BENEFITS IFOOD. TOP 1
                        ' keeps duplicates of that row from mattering.
                        cm.CommandText = "Select TOP 1 * from Ticket Where CodFinalizadora='03' And UPPER(Bairro)='TICKET' AND UPPER(NOME)='BENEFITS IFOOD'"
                    ElseIf PgtoOnLine = "S" Then
                        If Cod.Trim.ToUpper = "VOUCHER" Then
                            ' Example: a Cod of " voucher " reaches SQL as VOUCHER. A ticket whose
                            ' IFood column holds "Voucher iFood" is upper-cased to "VOUCHER
                            ' IFOOD", which contains VOUCHER, so that ticket is found.
                            cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraIFood))) Like '%' + @Cod + '%'"
                        Else
                            cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraIFood))) Like '%' + @Cod + '%'"
                        End If
                    Else
                        cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraIFood))) Like '%' + @Cod + '%'"
                    End If

                    ' Matching is by substring, so a plain "ELO" would also hit rows mapped to
                    ' codes stored as ELOD or ELO-D, and those rows are excluded here. The clause
                    ' is appended to whichever of the three queries above was chosen, including
                    ' the benefit lookup.
                    If Cod.Trim.ToUpper = "ELO" Then
                        cm.CommandText &= " And Upper(Ltrim(Rtrim(CodFinalizadoraIFood))) NOT LIKE '%ELOD%' And Upper(Ltrim(Rtrim(CodFinalizadoraIFood))) NOT LIKE '%ELO-D%'"
                    End If

                    ' Only the first row is read. None of these queries has an ORDER BY, so when a
                    ' code matches several tickets the database decides which one is used.
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader

                        ' HasRows is tested before Read. A code with no matching row therefore
                        ' goes to the registration branch instead of reading from an empty result.
                        If dr.HasRows Then
                            dr.Read()

                            ' When the ticket has ValorTornaDescontoNoCupomFiscal set, the whole
                            ' payment amount is reported as discount. For example, a payment of
                            ' 12.50 sets ValorDescontoGerado to 12.50. Otherwise the caller's
                            ' value is left untouched.
                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If
                            ' This flag comes from the IFood online column of the matched ticket.
                            ' The PgtoOnLine argument does not filter the IFood lookup.
                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineIFood")) = "S", True, False)
                            ' For a benefit, BeneficioPlataforma is overwritten with the ticket's
                            ' Codigo as stored, while CodTicket gets the same value through
                            ' ColocaZero with a width of 3.
                            If BeneficioPlataforma.Trim.Length > 0 Then
                                BeneficioPlataforma = mCstr(dr("codigo"))
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                ' The benefit query returns only rows whose CodFinalizadora is
                                ' '03'. A found benefit therefore yields 03, just as a newly
                                ' registered benefit does below, so the tender is the same before
                                ' and after the ticket exists.
                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            ElseIf mCstr(dr("CodFinalizadoraIFood")).Length > 0 Then
                                ' CodTicket goes with the returned tender. InsereTicket numbers
                                ' Codigo separately within each CodFinalizadora, so the pair of
                                ' tender and Codigo identifies one ticket.
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                ' The result is taken from CodFinalizadora directly, not through
                                ' mCstr. A NULL there raises a cast error, which surfaces through
                                ' the Catch.
                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            ElseIf BeneficioPlataforma.Trim.Length > 0 Then
                                If InsereTicket(BeneficioPlataforma.Trim, Tipo, CodTicket, True) = True Then
                                    PegaCodigoFinalizadora = "03"
                                Else
                                    CodTicket = "000"
                                    PegaCodigoFinalizadora = "01"
                                End If
                            Else
                                If InsereTicket(Cod.Trim.ToUpper & " - IFood", Tipo, CodTicket) = True Then
                                    PegaCodigoFinalizadora = "05"
                                Else
                                    CodTicket = "000"
                                    PegaCodigoFinalizadora = "01"
                                End If
                            End If
                        Else
                            ' A code with no ticket row is registered through InsereTicket. A
                            ' benefit is registered under its own text and returns 03; anything
                            ' else is registered as the code plus " - IFood" and returns 05. If
                            ' registration fails, CodTicket is reset to "000" and 01 is returned.
                            If BeneficioPlataforma.Trim.Length > 0 Then
                                ' InsereTicket takes CodTicket ByRef and fills it only after the
                                ' row is written. On failure it leaves the caller's value in
                                ' place, which is why CodTicket is forced to "000" here before
                                ' returning 01.
                                If InsereTicket(BeneficioPlataforma.Trim, Tipo, CodTicket, True) = True Then
                                    PegaCodigoFinalizadora = "03"
                                Else
                                    CodTicket = "000"
                                    PegaCodigoFinalizadora = "01"
                                End If
                            Else
                                ' Example: Cod " pix " is registered with Nome "PIX - IFood" and
                                ' the same text in CodFinalizadoraIFood. A later IFood lookup of
                                ' PIX upper-cases that column to "PIX - IFOOD", which contains
                                ' PIX. The new ticket is then found, and its CodFinalizadora 05 is
                                ' returned from the row.
                                If InsereTicket(Cod.Trim.ToUpper & " - IFood", Tipo, CodTicket) = True Then
                                    PegaCodigoFinalizadora = "05"
                                Else
                                    CodTicket = "000"
                                    PegaCodigoFinalizadora = "01"
                                End If
                            End If
                        End If

                    End Using
                ElseIf Tipo = "ZENVAFEN" Then
                    ' ZENVAFEN is the only platform matched by equality rather than by substring, so
                    ' its stored code must equal the sent code after trimming and upper-casing.
                    ' Unknown ZENVAFEN codes are not registered.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraZENVAFEN))) = @Cod"
                    ' ZENVAFEN reads the same kinds of columns as the substring platforms; only
                    ' the WHERE test differs. Example: a stored " debito " matches a sent
                    ' "DEBITO", but a stored "DEBITO ONLINE" does not.
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineZENVAFEN")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraZENVAFEN")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            ' No row for the code means the fallback pair, CodTicket "000" with
                            ' tender 01. This is the same pair used when Cod is blank or Tipo is
                            ' unlisted.
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Neemo" Then
                    ' PgtoOnLine "S" or "N" limits Neemo matches to tickets with or without the
                    ' online flag, so one Neemo code can map to two tenders. Any other value,
                    ' including the default empty string, skips this filter.
                    If PgtoOnLine = "S" Then
                        ' Example: with PgtoOnLine "S" and Cod "CARTAO", a ticket holding CARTAO
                        ' whose Neemo online flag is NULL or N is not returned. The call then goes
                        ' on to register a new ticket unless NaoPegarFinalizadoraSeNaoExistir is
                        ' True.
                        cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraNeemo))) like '%' + @Cod + '%' And IsNull(PagamentoOnLineNeemo,'')='S'"
                    ElseIf PgtoOnLine = "N" Then
                        ' IsNull turns a NULL flag into an empty string. In this query a ticket
                        ' with no flag set therefore counts as offline, while the "S" query needs
                        ' the flag to be exactly S.
                        cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraNeemo))) like '%' + @Cod + '%' And IsNull(PagamentoOnLineNeemo,'')<>'S'"
                    Else
                        cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraNeemo))) like '%' + @Cod + '%'"
                    End If
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineNeemo")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraNeemo")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            ElseIf InsereTicket(Cod.Trim.ToUpper, Tipo, CodTicket) = True Then
                                PegaCodigoFinalizadora = "05"
                            ElseIf NaoPegarFinalizadoraSeNaoExistir = False Then
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            ' With NaoPegarFinalizadoraSeNaoExistir True, an unknown Neemo code is
                            ' neither registered nor given the fallback, so the result is Nothing
                            ' and CodTicket is left as the caller passed it.
                            If NaoPegarFinalizadoraSeNaoExistir = False Then
                                ' Neemo codes are registered without a platform suffix: Cod "
                                ' dinheiro " becomes a ticket named DINHEIRO, with DINHEIRO in
                                ' CodFinalizadoraNeemo. InsereTicket writes only Codigo, Nome and
                                ' the two tender columns, so the new row's PagamentoOnLineNeemo is
                                ' whatever the table gives a column the insert does not list.
                                If InsereTicket(Cod.Trim.ToUpper, Tipo, CodTicket) = True Then
                                    PegaCodigoFinalizadora = "05"
                                Else
                                    CodTicket = "000"
                                    PegaCodigoFinalizadora = "01"
                                End If
                            End If
                        End If
                    End Using
                ElseIf Tipo = "Melrelio" Then
                    ' Melrelio and the platforms after it share one shape. Each does a substring
                    ' match on its own CodFinalizadora column, reads an online flag column,
                    ' applies the shared discount rule, and gives the 01 and "000" fallback when
                    ' nothing matches. AiqFome differs in its query and is the only one of them
                    ' that registers unknown codes.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraMelrelio))) Like '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineMelrelio")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraMelrelio")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Wabiz" Then
                    If Cod.Trim.ToUpper.Length > 0 Then
                        ' A Ticket row can carry codes for several platforms at once, each in its
                        ' own column. This branch looks only at the Wabiz column, so one row can
                        ' serve Wabiz and, for example, Rappi, each with its own code.
                        cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraWabiz))) LIKE '%' + @Cod + '%'"
                        Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                            If dr.HasRows Then
                                dr.Read()

                                FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineWabiz")) = "S", True, False)

                                If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                    ValorDescontoGerado = ValorPgto
                                End If

                                If mCstr(dr("CodFinalizadoraWabiz")).Length > 0 Then
                                    CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                    PegaCodigoFinalizadora = dr("CodFinalizadora")
                                Else
                                    CodTicket = "000"
                                    PegaCodigoFinalizadora = "01"
                                End If
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        End Using
                    Else
                        CodTicket = "000"
                        PegaCodigoFinalizadora = "01"
                    End If
                ElseIf Tipo = "Delivery Direto" Then
                    ' The column name drops the space in the Tipo "Delivery Direto". InsereTicket
                    ' builds its column name as CodFinalizadora followed by Tipo unchanged. It is
                    ' called only for IFood, Neemo and AiqFome, whose Tipo values equal their
                    ' column suffixes.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraDeliveryDireto))) Like '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineDeliveryDireto")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraDeliveryDireto")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Valvonex" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraValvonex))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            ' Valvonex takes its online flag from the PagamentoOnLineCrowFood
                            ' column, not from a column named after Valvonex. That column has to
                            ' be set on a Valvonex ticket for FinalizadoraPagaOnLine to come back
                            ' True.
                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineCrowFood")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraValvonex")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "UberEats" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraUberEats))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineUberEats")) = "S", True, False)

                            ' ValorTornaDescontoNoCupomFiscal is a single column shared by every
                            ' platform, while the online flag has one column per platform. A
                            ' ticket mapped to several platforms therefore turns its payments into
                            ' discount on all of them.
                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraUberEats")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "UaiRango" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraUaiRango))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineUaiRango")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraUaiRango")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Delivery Much" Then
                    ' As with Delivery Direto, the column suffix DeliveryMuch is the Tipo with its
                    ' space removed.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraDeliveryMuch))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineDeliveryMuch")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraDeliveryMuch")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                ' The result is the ticket's own tender as stored. For example, a
                                ' ticket under tender 05 with Codigo 12 returns 05, and CodTicket
                                ' is built from 12.
                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "ByFood" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraByFood))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineByFood")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraByFood")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "PediZap" Then
                    ' PediZap and PedZap are separate Tipo values, and PediZap reads the
                    ' CodFinalizadora2RS and PagamentoOnLine2RS columns.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadora2RS))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLine2RS")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadora2RS")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "AnotaAi" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraAnotaAi))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineAnotaAi")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraAnotaAi")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Rappi" Then
                    ' Only the Rappi column is searched. A code that exists solely in another
                    ' platform's column falls back to 01 here, even though a ticket with that text
                    ' exists.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraRappi))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineRappi")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraRappi")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "ELREBEX" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraELREBEX))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineELREBEX")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraELREBEX")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "PedZap" Then
                    ' PedZap reads CodFinalizadoraPedZap, a different column from the 2RS columns
                    ' used by PediZap. A ticket meant for both must be mapped in each column
                    ' separately.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraPedZap))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLinePedZap")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraPedZap")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "AiqFome" Then
                    ' With both a code and a coupon hash, a ticket matches on either one. Rows
                    ' with a blank AiqFome code are excluded first. The hash is passed as given,
                    ' neither trimmed nor upper-cased, while the column it is compared with is
                    ' upper-cased.
                    If Cod.Trim.Length > 0 And coupon_hash_Aiq_Fome.Trim.Length > 0 Then
                        ' Example: Cod "CREDITO" with a hash "X9" finds a ticket holding either
                        ' CREDITO or X9 in its AiqFome column.
                        cm.CommandText = "Select * from Ticket Where Len(LTrim(RTrim(CodFinalizadoraAiqFome)))>0 And (Upper(Ltrim(Rtrim(CodFinalizadoraAiqFome))) LIKE '%' + @Cod + '%'" & " or Upper(LTrim(RTrim(CodFinalizadoraAiqFome))) Like '%' + @CouponHash + '%')"
                    ElseIf Cod.Trim.Length > 0 And coupon_hash_Aiq_Fome.Trim.Length = 0 Then
                        cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraAiqFome))) LIKE '%' + @Cod + '%'"
                    Else
                        ' This query is reached only with a blank Cod, since the outer test lets
                        ' AiqFome in on a coupon hash alone.
                        cm.CommandText = "Select * from Ticket Where Len(LTrim(RTrim(CodFinalizadoraAiqFome)))>0 And Upper(LTrim(RTrim(CodFinalizadoraAiqFome))) Like '%' + @CouponHash + '%'"
                    End If
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineAiqFome")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraAiqFome")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            ' An unknown AiqFome code is registered as the code plus " - AiqFome"
                            ' and returns 05. Most other platforms fall back to 01 without
                            ' registering anything.
                            If InsereTicket(Cod.Trim.ToUpper & " - AiqFome", Tipo, CodTicket) = True Then
                                PegaCodigoFinalizadora = "05"
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        End If
                    End Using
                ElseIf Tipo = "GloriaFood" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraGloriaFood))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineGloriaFood")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraGloriaFood")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Meu Cardapio" Then
                    ' Like the Delivery platforms, the column suffix MeuCardapio is the Tipo with
                    ' its space removed.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraMeuCardapio))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineMeuCardapio")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraMeuCardapio")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Americanas" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraAmericanas))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineAmericanas")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraAmericanas")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "Goomer" Then
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraGoomer))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineGoomer")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraGoomer")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                ElseIf Tipo = "CardapioWeb" Then
                    ' A Tipo reaches a query only if it has a branch here. Each branch also needs
                    ' its own CodFinalizadora and PagamentoOnLine columns in Ticket. Without a
                    ' branch, the final Else gives the fallback with no query.
                    cm.CommandText = "Select * from Ticket Where Upper(Ltrim(Rtrim(CodFinalizadoraCardapioWeb))) LIKE '%' + @Cod + '%'"
                    Using dr As SqlClient.SqlDataReader = cm.ExecuteReader
                        If dr.HasRows Then
                            dr.Read()

                            FinalizadoraPagaOnLine = IIf(mCstr(dr("PagamentoOnLineCardapioWeb")) = "S", True, False)

                            If mCstr(dr("ValorTornaDescontoNoCupomFiscal")) = "S" Then
                                ValorDescontoGerado = ValorPgto
                            End If

                            If mCstr(dr("CodFinalizadoraCardapioWeb")).Length > 0 Then
                                CodTicket = ColocaZero(mCstr(dr("Codigo")), 3)

                                PegaCodigoFinalizadora = dr("CodFinalizadora")
                            Else
                                CodTicket = "000"
                                PegaCodigoFinalizadora = "01"
                            End If
                        Else
                            CodTicket = "000"
                            PegaCodigoFinalizadora = "01"
                        End If
                    End Using
                Else
                    ' A Tipo not listed above gets the fallback without querying.
                    CodTicket = "000"
                    PegaCodigoFinalizadora = "01"
                End If
            Else
                CodTicket = "000"
                PegaCodigoFinalizadora = "01"
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the message. The original type, such
            ' as SqlException, and its stack trace are not kept.
            Throw New Exception(ex.Message)
        Finally
            ' This runs on every path, so the connection opened above is closed even when a query
            ' or InsereTicket throws.
            cm.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Registers a platform payment that has no ticket yet: a new Ticket row named Descricao, under
    ''' tender 05 (03 for a platform benefit), with the next Codigo of that tender and Descricao in
    ''' the platform's CodFinalizadora column, so the next lookup of the same code finds it.
    ''' CodTicket gets the new Codigo with three digits. Returns True when the row was written.
    ''' </summary>
    Public Function InsereTicket(ByVal Descricao As String, ByVal Tipo As String, ByRef CodTicket As String, Optional ByVal Beneficio As Boolean = False) As Boolean
        ' InsereTicket uses its own command and connection. It is called while
        ' PegaCodigoFinalizadora still has a data reader open on its connection, and a
        ' SqlConnection without multiple active result sets cannot run a second command while a
        ' reader is open.
        Dim cm As New SqlClient.SqlCommand
        Try
            cm.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cm.Connection.Open()
            ' Tender 03 marks a benefit and 05 any other newly registered platform payment. These
            ' are the codes PegaCodigoFinalizadora returns after a successful registration.
            cm.Parameters.Add("@CodFinalizadora", SqlDbType.Char).Value = IIf(Beneficio, "03", "05")
            cm.Parameters.Add("@Nome", SqlDbType.VarChar).Value = Descricao
            ' Codigo is numbered within each tender. Example: if tender 05 already has Codigo 1, 2
            ' and 7, the next is 8. With no 05 rows, Max is NULL, IsNull makes it 0, and the first
            ' Codigo is 1.
            cm.CommandText = "Select IsNull(Max(Codigo),0) + 1 From Ticket Where CodFinalizadora=@CodFinalizadora"
            Dim Codigo As Integer = mCint(cm.ExecuteScalar)
            ' The earlier parameters stay on the command, so the insert below reuses
            ' @CodFinalizadora and @Nome. @Nome fills both the Nome column and the platform
            ' column.
            cm.Parameters.Add("@Codigo", SqlDbType.Int).Value = Codigo
            ' Tipo is spliced into the SQL text as part of a column name, not passed as a
            ' parameter, so it must equal a Ticket column suffix exactly. Example: Tipo IFood
            ' targets CodFinalizadoraIFood. The callers in PegaCodigoFinalizadora pass IFood,
            ' Neemo or AiqFome.
            cm.CommandText = "Insert Into Ticket (Codigo, Nome, CodFinalizadora, CodFinalizadora" & Tipo & ") Values (@Codigo, @Nome, @CodFinalizadora, @Nome)"
            ' ExecuteNonQuery returns the number of rows affected. Only a positive count sets
            ' CodTicket and returns True, so CodTicket always matches the Codigo just inserted.
            If cm.ExecuteNonQuery > 0 Then
                CodTicket = ColocaZero(CStr(Codigo), 3)
                Return True
            End If
        Catch ex As Exception
            ' A failed registration returns False, and the caller falls back to tender 01.
        Finally
            ' This runs on success and on failure alike, so this connection is closed before
            ' control returns to the caller, whose own connection is still open.
            cm.Connection.Close()
        End Try
        ' Reached when the insert affected no rows or anything above threw, for example a Tipo
        ' that names no existing column. CodTicket then keeps the value the caller passed in.
        Return False
    End Function

End Module
