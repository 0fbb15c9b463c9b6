' Turns a Goomer order into the local delivery record and its item movement rows, and keeps the
' Goomer refresh token in the Config table. RetornaEntregaGoomer fills the caller's Entrega in a
' fixed order. Header, customer and amount fields come first, then payments, then the customer
' lookup or insert that sets CLIENTE. After that it expands the item lines, and only then builds
' TMoventra, which depends on CLIENTE. The two token methods each open their own connection to
' ConexaoTaltatix and close it in Finally.
Namespace Goomer
Public Class Funcoes
    ''' <summary>
    ''' Results come back only through the ByRef arguments, because no return value is assigned. Any
    ''' exception is absorbed by the empty Catch and stops the mapping where it occurred: XEntrega
    ''' keeps the fields already set, and TMoventra stays as the caller passed it.
    ''' </summary>
    Function RetornaEntregaGoomer(XPedido As order, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra))
        Try
            ' POPULA A CLASSE ENTREGA PARA GRAVAR
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "Goomer"
            XEntrega.TipoDelivery = ""
            XEntrega.NumeroPedidoDelivery = XPedido.id
            ' Kept only if the delivery date below cannot be parsed; otherwise deliveryDateTime replaces it.
            XEntrega.DATAENTREGA = Now().AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao)
            If XPedido.customer IsNot Nothing Then
                XEntrega.cpf = mCstr(XPedido.customer.cpf)
                XEntrega.CELULAR = mCstr(XPedido.customer.phone)
                XEntrega.FONE = mCstr(XPedido.customer.phone)
                XEntrega.Nome = mCstr(XPedido.customer.name)
                XEntrega.NOMCLIENTE = mCstr(XPedido.customer.name)
                ' The integration key is chosen by priority: cpf, then phone, then name. With an
                ' empty cpf and a filled phone, the phone becomes the key, and the same key is
                ' used below to find or insert the customer.
                If mCstr(XPedido.customer.cpf).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.cpf)
                ElseIf mCstr(XPedido.customer.phone).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.phone)
                Else
                    XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.name)
                End If
            End If
            If XPedido.address IsNot Nothing Then
                XEntrega.BAIRRO = mCstr(XPedido.address.neighborhood)
                ' City and state fall back to the company's own only when Goomer sends them as
                ' Nothing; an empty string is kept as is.
                If XPedido.address.city IsNot Nothing Then
                    XEntrega.Cidade = mCstr(XPedido.address.city)
                Else
                    XEntrega.Cidade = CIDADEEMPRESA
                End If
                XEntrega.Endereco = mCstr(XPedido.address.street) & " - " & mCstr(XPedido.address.streetNumber)
                XEntrega.Complement = mCstr(XPedido.address.complement)
                XEntrega.CEP = mCstr(XPedido.address.zipCode)
                If XPedido.address.state IsNot Nothing Then
                    XEntrega.UF = mCstr(XPedido.address.state)
                Else
                    XEntrega.UF = UFEMPRESA
                End If
            End If
            XEntrega.BAIXA = "N"
            ' Characters 1-4, 6-7 and 9-10 are read as year, month and day and rebuilt as
            ' day/month/year for CDate. The time part is dropped, and parsing follows the current
            ' culture. A date that cannot be parsed is skipped.
            Dim vDataC As String = Mid(XPedido.orderDateTime, 9, 2) & "/" & Mid(XPedido.orderDateTime, 6, 2) & "/" & Mid(XPedido.orderDateTime, 1, 4)
            If IsDate(vDataC) Then XEntrega.DATAC = CDate(vDataC)
            Dim vDataEntrega As String = Mid(XPedido.deliveryDateTime, 9, 2) & "/" & Mid(XPedido.deliveryDateTime, 6, 2) & "/" & Mid(XPedido.deliveryDateTime, 1, 4)
            If IsDate(vDataEntrega) Then XEntrega.DATAENTREGA = CDate(vDataEntrega)
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            ' TimeOfDay formats as hours:minutes:seconds for a time within one day, so the first
            ' five characters give hours and minutes.
            XEntrega.HORA = Mid(Now().TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            Dim vCartao As String = "", vMarcaCartao As String = "", vCompravista As String = False
            XEntrega.OBS = ""
            XEntrega.PorcentTaxa = 0
            ' The operation is compared case-insensitively. Pickup kinds mark the order for
            ' counter pickup, and since OBS was just emptied, OBS becomes exactly the pickup note.
            If mCstr(XPedido.operation).ToUpper = "TERMINAL" Or mCstr(XPedido.operation).ToUpper = "TAKEAWAY" Or mCstr(XPedido.operation).ToUpper = "KIOSK" Then
                XEntrega.RETIRARBALCAO = "S"
                XEntrega.OBS &= "\Vem Buscar"
            Else
                XEntrega.RETIRARBALCAO = "N"
            End If
            XEntrega.SitCancela = ""
            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(XPedido.subtotal, False))
            ' TARIFA merges the delivery fee and the service fee into one amount.
            XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.deliveryFee, False)) + mCdec(RetornaValorFormatado(XPedido.serviceFee, False))
            XEntrega.Gorjeta = 0
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(XPedido.discount, False))
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.total, False))
            ' Only a positive change amount is kept; zero or a negative value leaves TROCO at 0.
            If mCdec(RetornaValorFormatado(XPedido.paymentChange, False)) > 0 Then
                XEntrega.TROCO = mCdec(RetornaValorFormatado(XPedido.paymentChange, False))
            Else
                XEntrega.TROCO = 0
            End If
            XEntrega.TIPO = "0"
            XEntrega.DisplayId = mCstr(XPedido.identifierCode)
            ' Each payment overwrites SITUACAOPGTO and FORMA, so both end up describing the last
            ' payment, while FORMACARTAO appends every payment's card brand. An OFFLINE method
            ' marks the order unpaid (N), and any other method marks it paid (S). A Nothing
            ' payments list throws here, and the Catch then skips the customer and item steps.
            For Each Pagto As Payment In XPedido.payments
                If mCstr(Pagto.method).ToUpper.Trim = "OFFLINE" Then
                    XEntrega.SITUACAOPGTO = "N"
                Else
                    XEntrega.SITUACAOPGTO = "S"
                End If
                Dim iSomaCartao As Double
                ' When change is due, the change amount rather than the total is used to look up
                ' the finalizer code and is later written into FORMA.
                Dim NovaFormaPG As String = PegaCodigoFinalizadora(mCstr(Pagto.type), vMarcaCartao, "Goomer", IIf(XEntrega.TROCO > 0, XEntrega.TROCO, XEntrega.TOTAL), iSomaCartao, vCompravista, "", "", "", False)
                vCartao = NovaFormaPG
                If XEntrega.TROCO > 0 Then
                    ' The amount is formatted with two decimals and no digit grouping, then
                    ' right-aligned in eight characters after the code. A value of 45.9 becomes "
                    ' 45.90", with the culture's decimal separator.
                    XEntrega.FORMA = vCartao & Right(Space(6) & FormatNumber(XEntrega.TROCO, 2, TriState.UseDefault, TriState.UseDefault, TriState.False).Trim, 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & vMarcaCartao
                ElseIf XEntrega.TOTAL > 0 Then
                    XEntrega.FORMA = vCartao & Right(Space(6) & FormatNumber(XEntrega.TOTAL, 2, TriState.UseDefault, TriState.UseDefault, TriState.False).Trim, 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & vMarcaCartao
                End If
            Next
            ' PEGA O CLIENTE EM BANCO DE DADOS ----------------------------------------------------------------------- INICIO
            Dim xCliente As New Clientes
            xCliente = xCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", "", "", "",
                                                "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "")
            ' A CODIGO of 0 is taken as no stored customer matching IdClienteIntegracao, so a new
            ' one is built from the delivery fields and inserted.
            If mCint(xCliente.CODIGO, 0) = 0 Then
                xCliente.BAIRRO = XEntrega.BAIRRO
                xCliente.CELULAR = XEntrega.CELULAR
                xCliente.cep = mCstr(XEntrega.CEP)
                xCliente.cidade = XEntrega.Cidade
                xCliente.CPF = XEntrega.cpf
                xCliente.EMAIL = mCstr(XEntrega.EMAIL)
                xCliente.ENDER = XEntrega.Endereco
                xCliente.ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
                xCliente.NUMERO = ""
                xCliente.ESTADO = mCstr(XEntrega.UF)
                xCliente.FIDELIZACAO = 0
                xCliente.FIDELIZADO = "N"
                xCliente.IdClienteGoomer = XEntrega.IdClienteIntegracao
                xCliente.FONE = XEntrega.FONE
                xCliente.NOME = XEntrega.NOMCLIENTE
                xCliente.OBSCLI = ""
                xCliente.RG = ""
                xCliente.SITUACAO = "A"
                Dim vCliente As Long = xCliente.InsereCliente(xCliente, 0, 0, 0, "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "", "", "", "",
                                    XEntrega.IdClienteIntegracao, "", "")
                ' CLIENTE is set only when the insert returns a positive code; otherwise it keeps
                ' its prior value, which GeraRegistrosMoventra receives below.
                If vCliente > 0 Then
                    XEntrega.CLIENTE = vCliente
                End If
            Else
                ' For a stored customer, the stored code and CPF replace what the order sent.
                XEntrega.CLIENTE = xCliente.CODIGO
                XEntrega.cpf = xCliente.CPF
            End If
            ' PEGA O CLIENTE EM BANCO DE DADOS ----------------------------------------------------------------------- FIM
            Dim W As Integer = 64
            Dim XPlus As Integer = 0
            Dim TListaItensMoventra As New List(Of ItemPadrao)
            For Each Produto As Product In XPedido.products
                ' The bound is rounded up, so a fractional remainder gets its own line. Quantity 3
                ' gives three lines, 0.5 gives one, and 2.5 gives three.
                For vQtde As Integer = 1 To CInt(Math.Ceiling(mCdec(Produto.quantity)))
                    XPlus += 1
                    Dim iXItensCorrentes As New ItemPadrao
                    W += 1
                    iXItensCorrentes.IndiceAgru = Chr(W)
                    If TemNumeroESomenteNumero(mCstr(Produto.code)) AndAlso mCint(Produto.code, 0) > 0 Then
                        iXItensCorrentes.CodigoPDV = RetornaSomenteNumero(mCstr(Produto.code))
                    Else
                        iXItensCorrentes.CodigoPDV = ""
                    End If
                    iXItensCorrentes.PrecoUnitario = mCdec(RetornaValorFormatado(Produto.price, False))
                    ' A remaining quantity under 1 is kept as is; otherwise each line holds one unit.
                    If mCdec(Produto.quantity) - (vQtde - 1) < 1 Then
                        ' For quantity 2.5, the three lines get 1, 1 and 0.5.
                        iXItensCorrentes.Quantidade = mCdec(Produto.quantity) - (vQtde - 1)
                    Else
                        iXItensCorrentes.Quantidade = 1
                    End If
                    ' ValorTotal takes the unit price as is, not scaled by Quantidade.
                    iXItensCorrentes.ValorTotal = iXItensCorrentes.PrecoUnitario
                    ' IdVinculo and IndiceAgru are shared with this line's extras below, which
                    ' ties each extra to its parent line.
                    iXItensCorrentes.IdVinculo = XPlus
                    iXItensCorrentes.Nome = mCstr(Produto.name)
                    iXItensCorrentes.Descricao = mCstr(Produto.name)
                    iXItensCorrentes.Obs = ""
                    If Produto.observations IsNot Nothing Then
                        ' Observations are joined with a backslash, the same separator used in OBS
                        ' above.
                        For Each Obsg As String In Produto.observations
                            If iXItensCorrentes.Obs.Length > 0 Then
                                iXItensCorrentes.Obs &= "\" & mCstr(Obsg)
                            Else
                                iXItensCorrentes.Obs = mCstr(Obsg)
                            End If
                        Next
                    End If
                    Dim vSubItens As New List(Of SubItemPadrao)
                    If Produto.extras IsNot Nothing Then
                        ' Extras are rebuilt for every unit line, so a product of quantity 2 with
                        ' one extra gets one extra on each of its two lines.
                        For Each extra As Extra In Produto.extras
                            ' Each extra unit becomes its own sub-item. The Decimal bound is
                            ' rounded to an Integer here, not raised to the ceiling as the product
                            ' loop does.
                            For w2 As Integer = 1 To mCdec(extra.quantity)
                                ' POPULA OS SUBITENS
                                Dim XSubItemX As New SubItemPadrao
                                XSubItemX.IndiceAgru = Chr(W)
                                If TemNumeroESomenteNumero(mCstr(extra.code)) AndAlso mCint(extra.code, 0) > 0 Then
                                    XSubItemX.CodigoPDV = RetornaSomenteNumero(mCstr(extra.code))
                                Else
                                    XSubItemX.CodigoPDV = ""
                                End If
                                XSubItemX.PrecoUnitario = mCdec(RetornaValorFormatado(extra.price, False))
                                ' Sub-item quantity is 1 per unit, except when the product
                                ' quantity is below 1; then the extra's full quantity is written
                                ' instead.
                                If mCdec(Produto.quantity) < 1 Then
                                    XSubItemX.Quantidade = mCdec(RetornaValorFormatado(extra.quantity, False))
                                Else
                                    XSubItemX.Quantidade = 1
                                End If
                                XSubItemX.ValorTotal = XSubItemX.PrecoUnitario
                                XSubItemX.IdVinculo = XPlus
                                XSubItemX.Nome = mCstr(extra.name)
                                XSubItemX.Descricao = mCstr(extra.name)
                                vSubItens.Add(XSubItemX)
                            Next
                        Next
                    End If
                    ' ListaSubItens is assigned only when there is at least one extra, so lines
                    ' without extras keep whatever ItemPadrao starts with.
                    If vSubItens IsNot Nothing AndAlso vSubItens.Count > 0 Then
                        iXItensCorrentes.ListaSubItens = vSubItens
                    End If
                    TListaItensMoventra.Add(iXItensCorrentes)
                Next
            Next
            ' COM A CLASSE POPULADA Alinha OS DADOS DOS ITENS PARA GRAVAR NA TABELA DE ENTREGA
            Dim iCLasse As New ItemPadrao
            ' Alignment runs over the whole list before GeraRegistrosMoventra builds the rows.
            ' CLIENTE must already be resolved at this point, because it is passed in.
            iCLasse.AlinhaRegistrosItensPadrao(TListaItensMoventra, "", False)
            TMoventra = iCLasse.GeraRegistrosMoventra(TListaItensMoventra, XEntrega.CLIENTE, True)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns the token from the first Config row that is read. Any error, including a NULL column
    ''' that cannot convert to String, returns an empty string, and an empty Config table returns
    ''' Nothing.
    ''' </summary>
    Function RetornaRefreshToken() As String
        Dim Cmd As New SqlClient.SqlCommand
        Try
            Cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            Cmd.Connection.Open()
            Cmd.CommandText = "Select RefreshTokenGoomer From Config"
            Using Reader As SqlClient.SqlDataReader = Cmd.ExecuteReader
                If Reader.HasRows Then
                    Reader.Read()
                    Return Reader("RefreshTokenGoomer")
                End If
            End Using
        Catch ex As Exception
            Return ""
        Finally
            Cmd.Connection.Close()
        End Try

    End Function
    ''' <summary>
    ''' Writes the token to every Config row, since the UPDATE has no filter. Returns True when at
    ''' least one row changed and False when none did. On an error it shows the exception text in a
    ''' message box, then returns False.
    ''' </summary>
    Function GravaRefreshToken(refreshToken) As Boolean
        Dim Cmd As New SqlClient.SqlCommand
        Try
            Cmd.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            Cmd.Connection.Open()
            Cmd.CommandText = "Update Config Set RefreshTokenGoomer=@RefreshTokenGoomer"
            Cmd.Parameters.Clear()
            ' The untyped argument is sent as VarChar.
            Cmd.Parameters.Add("@RefreshTokenGoomer", SqlDbType.VarChar).Value = refreshToken
            Dim vRet As Integer = Cmd.ExecuteNonQuery
            If vRet > 0 Then
                Return True
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Cmd.Connection.Close()
        End Try
    End Function

End Class
End Namespace
