' Turns one AnotaAi order (Pedido) into a local delivery record, a customer and a movement list,
' all handed back through the ByRef arguments. RetornaEntregaAnotaAi first fills the Entrega
' header from the order's address, customer, type, fee, discount and payment data. It then finds
' or inserts the customer so the Entrega gets its CLIENTE code. Next it expands the items into
' ItemPadrao and SubItemPadrao entries, one per unit, tagged with a running letter. Finally it
' runs them through AlinhaRegistrosItensPadrao and GeraRegistrosMoventra to build TMoventra. Any
' exception ends the work silently, and the arguments stay as far as they were filled.
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace AnotaAi
Public Class Funcoes

  ''' <summary>
  ''' Results reach the caller only through XEntrega, TMoventra and XCliente. XCliente must already
  ''' be an instance, because RetornaCliente is called on it and its result then replaces it.
  ''' </summary>
  Public Function RetornaEntregaAnotaAi(ByVal XPedido As Pedido, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)
    Try
      XEntrega.Aplicacao = "I"
      XEntrega.Plataforma = "AnotaAi"
      XEntrega.TipoDelivery = ""

      XEntrega.NumeroPedidoDelivery = XPedido.info.id
      ' Address fields are copied only when the order has a deliveryAddress, and coordinates only
      ' when those exist too. Otherwise the Entrega keeps whatever values the caller passed in.
      If XPedido.info.deliveryAddress IsNot Nothing Then
        XEntrega.BAIRRO = mCstr(XPedido.info.deliveryAddress.neighborhood)
        XEntrega.Cidade = mCstr(XPedido.info.deliveryAddress.city)
        XEntrega.Endereco = mCstr(XPedido.info.deliveryAddress.formattedAddress)
        XEntrega.Complement = mCstr(XPedido.info.deliveryAddress.complement)
        XEntrega.Reference = mCstr(XPedido.info.deliveryAddress.reference)
        If XPedido.info.deliveryAddress.coordinates IsNot Nothing Then
          XEntrega.Latitude = mCstr(XPedido.info.deliveryAddress.coordinates.latitude)
          XEntrega.Longitude = mCstr(XPedido.info.deliveryAddress.coordinates.longitude)
        End If
      End If
      If XPedido.info.customer IsNot Nothing Then
        XEntrega.IdClienteIntegracao = mCstr(XPedido.info.customer.id)
        XEntrega.CELULAR = mCstr(XPedido.info.customer.phone)
        XEntrega.FONE = mCstr(XPedido.info.customer.phone)
        XEntrega.NOMCLIENTE = mCstr(XPedido.info.customer.name)
        XEntrega.Nome = mCstr(XPedido.info.customer.name)
      End If

      XEntrega.BAIXA = "N"
      ' cpf is blanked here, so the customer lookup below searches with an empty cpf. The
      ' Entrega's cpf is then taken from the matched or inserted customer.
      XEntrega.cpf = ""
      XEntrega.DATAC = Now
      XEntrega.DATAENTREGA = XEntrega.DATAC
      XEntrega.EMPRESA = "W"
      XEntrega.Expedido = "N"
      XEntrega.FIADO = "N"
      XEntrega.formacliente = ""
      XEntrega.FUNCIONAP = ""
      XEntrega.FUNCIONARI = Operador
      ' This keeps the first five characters of the time of day, so 14:07:33.5 becomes "14:07".
      XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
      XEntrega.IdCartaoTicket = ""
      XEntrega.IMPRESSO = "N"
      XEntrega.KM = 0

      Dim cFormapgto As String = ""
      Dim cCartao As String = ""
      Dim bcNaoAdicTroco As Boolean = False
      Dim nValorFinalizadora As Double

      XEntrega.OBS = mCstr(XPedido.info.observation)
      XEntrega.PorcentTaxa = 0

      ' The type comparison ignores case. "DELIVERY" means no counter pickup. "LOCAL" means pickup
      ' plus eating in, and any other type means plain pickup. For example, type "local" with OBS
      ' "sem cebola" gives "sem cebola\Vem Buscar\Vem Comer No Local".
      If mCstr(XPedido.info.type).ToUpper = "DELIVERY" Then
        XEntrega.RETIRARBALCAO = "N"
      Else
        If mCstr(XPedido.info.type).ToUpper = "LOCAL" Then
          XEntrega.RETIRARBALCAO = "S"
          ' An OBS that is empty or only whitespace is replaced by the note rather than having the
          ' note appended after a backslash.
          If XEntrega.OBS.Trim.Length > 0 Then
            XEntrega.OBS = XEntrega.OBS + "\" + "Vem Buscar\Vem Comer No Local"
          Else
            XEntrega.OBS = "Vem Buscar\Vem Comer No Local"
          End If
        Else
          XEntrega.RETIRARBALCAO = "S"
          If XEntrega.OBS.Trim.Length > 0 Then
            XEntrega.OBS = XEntrega.OBS + "\" + "Vem Buscar"
          Else
            XEntrega.OBS = "Vem Buscar"
          End If
        End If
      End If
      XEntrega.SitCancela = ""
      XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.info.deliveryFee, False))
      XEntrega.TIPO = "0"
      ' The discount is the sum of every discount amount, so amounts of 2 and 1.5 give DESCONTO
      ' 3.5.
      XEntrega.DESCONTO = XPedido.info.discounts.Sum(Function(o) mCdec(RetornaValorFormatado(o.amount, False)))
      XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.info.total, False))
      If XPedido.info.payments IsNot Nothing Then
        ' The change requested across all payments is summed, and TROCO stays untouched when
        ' payments is Nothing.
        XEntrega.TROCO = XPedido.info.payments.Sum(Function(o) mCdec(RetornaValorFormatado(o.changeFor, False)))
      End If

      ' The item subtotal is rebuilt from the order total. For example, total 50, fee 5 and
      ' discount 3 give SUBTOTAL 48.
      XEntrega.SUBTOTAL = XEntrega.TOTAL - XEntrega.TARIFA + XEntrega.DESCONTO
      XEntrega.SITUACAOPGTO = "N"
      If XPedido.info.payments IsNot Nothing Then
        If XPedido.info.payments.Count > 0 Then
          ' The payment form is resolved from the first payment only, trying its externalId first.
          ' If that payment is prepaid and the result starts with "01", the lookup is repeated
          ' with the payment's code, with cCartao cleared first.
          If mCstr(XPedido.info.payments(0).externalId).Length > 0 Then
            cFormapgto = PegaCodigoFinalizadora(mCstr(XPedido.info.payments(0).externalId), cCartao, "AnotaAi", mCdec(RetornaValorFormatado(XPedido.info.total, False)), nValorFinalizadora, bcNaoAdicTroco, "", "", "", False)
            If XPedido.info.payments(0).prepaid And Mid(cFormapgto, 1, 2) = "01" Then
              If mCstr(XPedido.info.payments(0).code).Length > 0 Then
                cCartao = ""
                cFormapgto = PegaCodigoFinalizadora(mCstr(XPedido.info.payments(0).code), cCartao, "AnotaAi", mCdec(RetornaValorFormatado(XPedido.info.total, False)), nValorFinalizadora, bcNaoAdicTroco, "", "", "", False)
              End If
            End If
          Else
            If mCstr(XPedido.info.payments(0).code).Length > 0 Then
              cFormapgto = PegaCodigoFinalizadora(mCstr(XPedido.info.payments(0).code), cCartao, "AnotaAi", mCdec(RetornaValorFormatado(XPedido.info.total, False)), nValorFinalizadora, bcNaoAdicTroco, "", "", "", False)
            End If
          End If
        Else
          ' With an empty payment list, and likewise when payments is Nothing, the lookup still
          ' runs with an empty identifier so cFormapgto gets a value.
          cFormapgto = PegaCodigoFinalizadora("", cCartao, "AnotaAi", mCdec(RetornaValorFormatado(XPedido.info.total, False)), nValorFinalizadora, bcNaoAdicTroco, "", "", "", False)
        End If
        ' A prepaid first payment marks the order as paid. Otherwise the flag follows
        ' bcNaoAdicTroco, which starts False and is passed to each lookup call.
        If XPedido.info.payments.Count > 0 AndAlso XPedido.info.payments(0).prepaid Then
          XEntrega.SITUACAOPGTO = "S"
        Else
          XEntrega.SITUACAOPGTO = IIf(bcNaoAdicTroco, "S", "N")
        End If
      Else
          cFormapgto = PegaCodigoFinalizadora("", cCartao, "AnotaAi", mCdec(RetornaValorFormatado(XPedido.info.total, False)), nValorFinalizadora, bcNaoAdicTroco, "", "", "", False)
      End If

      ' When change is requested, FORMA carries the change amount. Otherwise it carries the order
      ' total, and with both at zero FORMA is left unchanged. In each case the amount goes through
      ' Right(Space(6) + …, 8), which keeps its last eight characters, so a six-character amount
      ' gets two leading spaces.
      If XEntrega.TROCO > 0 Then
        XEntrega.FORMA = cFormapgto + Right(Space(6) + FormatNumber(XEntrega.TROCO, 2), 8)
        ' cCartao is appended to whatever FORMACARTAO already held, not assigned over it.
        XEntrega.FORMACARTAO = XEntrega.FORMACARTAO + cCartao
      Else
        If XEntrega.TOTAL > 0 Then
          ' The fifth FormatNumber argument, vbFalse, turns off digit grouping for the total. The
          ' change amount above uses the default grouping.
          XEntrega.FORMA = cFormapgto + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2, , , vbFalse)), 8)
          XEntrega.FORMACARTAO = XEntrega.FORMACARTAO + cCartao
        End If
      End If


      ' The customer is looked up by integration id, cpf (empty at this point) and phone.
      XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", XEntrega.cpf, XEntrega.FONE, "")
      ' A CODIGO of 0 means no match. A new customer is then built from the delivery data and
      ' inserted, and the code InsereCliente returns becomes the Entrega's CLIENTE.
      If mCint(XCliente.CODIGO, 0) = 0 Then
        XCliente.BAIRRO = XEntrega.BAIRRO
        XCliente.CELULAR = XEntrega.CELULAR
        If XPedido.info.deliveryAddress IsNot Nothing Then
          XCliente.CEP = mCstr(XPedido.info.deliveryAddress.postalCode)
          XCliente.CIDADE = XEntrega.Cidade
          XCliente.ESTADO = mCstr(XPedido.info.deliveryAddress.state)
        End If
        XCliente.CPF = XEntrega.cpf
        XCliente.EMAIL = ""
        XCliente.ENDER = XEntrega.Endereco
        ' The delivery address is the street address plus " - " plus the complement, so the
        ' separator appears even when the complement is empty.
        XCliente.ENDERENT = XEntrega.Endereco + " - " + XEntrega.Complement
        XCliente.NUMERO = ""
        XCliente.FIDELIZACAO = 0
        XCliente.FIDELIZADO = "N"
        XCliente.IdClienteAnotaAi = XEntrega.IdClienteIntegracao
        XCliente.FONE = XEntrega.FONE
        XCliente.NOME = XEntrega.NOMCLIENTE
        XCliente.OBSCLI = ""
        XCliente.RG = ""
        XCliente.SITUACAO = "A"
        Dim CodigoCliente As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "")
        XEntrega.CLIENTE = CodigoCliente
        XEntrega.cpf = XCliente.CPF
      Else
        XEntrega.CLIENTE = XCliente.CODIGO
        XEntrega.cpf = XCliente.CPF
      End If


      'Pegando os itens
      Dim Indice As Integer = 0
      ' IndiceAgru is a character code, and it is incremented before each use. The first unit of
      ' the first item therefore gets Chr(65), "A", the next unit "B", and so on across all items.
      Dim IndiceAgru As Integer = 64
      Dim TItemPadrao As New List(Of Integracao.ItemPadrao)

      If XPedido.info.items IsNot Nothing Then
        For Each itemPedido In XPedido.info.items
          Dim bNItens As Integer
          Dim bItens As Integer
          Indice = Indice + 1

          ' Each unit becomes its own ItemPadrao with Quantidade 1. CInt rounds fractional
          ' quantities (2.5 becomes 2), and a quantity of 0 produces no entries.
          For bItens = 1 To CInt(mCdec(itemPedido.quantity))
            Dim TSub As List(Of Integracao.SubItemPadrao) = New List(Of Integracao.SubItemPadrao)
            Dim itemPadrao As New Integracao.ItemPadrao
            IndiceAgru = IndiceAgru + 1
            itemPadrao.IndiceAgru = Chr(IndiceAgru)


            If (TemNumeroESomenteNumero((mCstr(itemPedido.externalId)))) AndAlso (RetornaSomenteNumero(mCstr(itemPedido.externalId)).Length > 0) Then
              itemPadrao.CodigoPDV = RetornaSomenteNumero(mCstr(itemPedido.externalId))
            Else
              itemPadrao.CodigoPDV = ""
            End If

            itemPadrao.Quantidade = 1

            ' The unit price falls back in this order: total÷quantity, totalPrice÷quantity, price,
            ' then unitPrice. For example, total 30 with quantity 2 gives 15 per unit. If none is
            ' positive, the price keeps its default.
            If mCdec(RetornaValorFormatado(itemPedido.total, False)) > 0 And mCdec(itemPedido.quantity) > 0 Then
              itemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(itemPedido.total, False)) / mCdec(itemPedido.quantity))
            ElseIf mCdec(RetornaValorFormatado(itemPedido.totalPrice, False)) > 0 And mCdec(itemPedido.quantity) > 0 Then
              itemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(itemPedido.totalPrice, False)) / mCdec(itemPedido.quantity))
            ElseIf mCdec(RetornaValorFormatado(itemPedido.price, False)) > 0 Then
              itemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(itemPedido.price, False)))
            ElseIf mCdec(RetornaValorFormatado(itemPedido.unitPrice, False)) > 0 Then
              itemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(itemPedido.unitPrice, False)))
            End If
            itemPadrao.ValorTotal = itemPadrao.PrecoUnitario

            ' Indice counts order items from 1. The item and all its subitems share it as
            ' IdVinculo, which ties them together.
            itemPadrao.IdVinculo = Indice
            itemPadrao.Nome = mCstr(itemPedido.name)
            itemPadrao.Descricao = mCstr(itemPedido.name)
            itemPadrao.Obs = mCstr(itemPedido.observation)

            If itemPedido.subItems IsNot Nothing Then
              Dim XProduto As New ProdutoTaltatix
              Dim NumPizzas As Integer = 0

              ' This first pass totals the quantities of the subitems whose product has Vinculo
              ' "PIZZAS". The total decides the fraction label applied next.
              For Each subItemPedido In itemPedido.subItems
                If (TemNumeroESomenteNumero(mCstr(subItemPedido.externalId))) AndAlso RetornaSomenteNumero(mCstr(subItemPedido.externalId)).Length > 0 Then
                  If XProduto.RetornaProduto((subItemPedido.externalId), 1, "", 0, "", XProduto, False, False).CODIGO > 0 Then
                    If XProduto.Vinculo.Trim.ToUpper = "PIZZAS" Then
                      NumPizzas = NumPizzas + mCdec(subItemPedido.quantity)
                    End If
                  End If
                End If
              Next

              For Each subItemPedido In itemPedido.subItems
                ' The prefix is written into the order's own subitem name, and only when bItens =
                ' 1. Later units of the same item reuse the already-prefixed name instead of
                ' stacking "1/2 1/2 ".
                If bItens = 1 AndAlso (TemNumeroESomenteNumero((subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0) Then
                  If XProduto.RetornaProduto((subItemPedido.externalId), 1, "", 0, "", XProduto, False, False).CODIGO > 0 Then
                    If XProduto.Vinculo.Trim.ToUpper = "PIZZAS" Then
                      ' Only pizza totals of 2, 3 and 4 get a "1/n " label. Any other total leaves
                      ' the names as they are.
                      If NumPizzas = 2 Then
                        subItemPedido.name = "1/2 " + subItemPedido.name
                      ElseIf NumPizzas = 3 Then
                        subItemPedido.name = "1/3 " + subItemPedido.name
                      ElseIf NumPizzas = 4 Then
                        subItemPedido.name = "1/4 " + subItemPedido.name
                      End If
                    End If
                  End If
                End If
              Next

              For Each subItemPedido In itemPedido.subItems
                ' A subitem whose externalId passes one of the three TemNumeroESomente… checks and
                ' contains digits is split into one SubItemPadrao per unit. Any other subitem
                ' becomes a single entry keeping its sent quantity.
                If (((TemNumeroESomenteNumero(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0)) Or ((TemNumeroESomenteLetraO(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0)) Or ((TemNumeroESomenteLetraP(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0))) Then
                  For bNItens = 1 To CInt(mCdec(subItemPedido.quantity))
                    Dim subItemPadrao As New Integracao.SubItemPadrao

                    If (((TemNumeroESomenteNumero(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0)) Or ((TemNumeroESomenteLetraO(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0)) Or ((TemNumeroESomenteLetraP(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0))) Then
                      subItemPadrao.CodigoPDV = RetornaSomenteNumero(mCstr(subItemPedido.externalId))
                    Else
                      subItemPadrao.CodigoPDV = ""
                    End If

                    ' An externalId starting with "P" that passes the letter-P check advances the
                    ' letter, so that subitem starts a new group. Other subitems share the current
                    ' letter, and later items continue counting from it.
                    If Mid(mCstr(subItemPedido.externalId).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(subItemPedido.externalId)) And RetornaSomenteNumero(mCstr(subItemPedido.externalId)).Length > 0 Then
                      IndiceAgru = IndiceAgru + 1
                    End If
                    subItemPadrao.IndiceAgru = Chr(IndiceAgru)
                    subItemPadrao.Quantidade = 1
                    ' Subitem prices are filled only when the parent unit has no price of its own.
                    ' The fallback order here is price, unitPrice, totalPrice÷quantity, then
                    ' total÷quantity.
                    If itemPadrao.ValorTotal = 0 Then
                      If mCdec(RetornaValorFormatado(subItemPedido.price, False)) > 0 Then
                        subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.price, False)))
                      ElseIf mCdec(RetornaValorFormatado(subItemPedido.unitPrice, False)) > 0 Then
                        subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.unitPrice, False)))
                      ElseIf mCdec(RetornaValorFormatado(subItemPedido.totalPrice, False)) > 0 And mCdec(subItemPedido.quantity) > 0 Then
                        subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.totalPrice, False)) / mCdec(subItemPedido.quantity))
                      ElseIf mCdec(RetornaValorFormatado(subItemPedido.total, False)) > 0 And mCdec(subItemPedido.quantity) > 0 Then
                        subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.total, False)) / mCdec(subItemPedido.quantity))
                      End If
                      subItemPadrao.ValorTotal = subItemPadrao.PrecoUnitario
                    End If
                    subItemPadrao.IdVinculo = Indice
                    subItemPadrao.Nome = mCstr(subItemPedido.name)
                    subItemPadrao.Descricao = mCstr(subItemPedido.name)

                    TSub.Add(subItemPadrao)
                  Next
                Else
                  Dim subItemPadrao As New Integracao.SubItemPadrao

                  If (((TemNumeroESomenteNumero(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0)) Or ((TemNumeroESomenteLetraO(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0)) Or ((TemNumeroESomenteLetraP(mCstr(subItemPedido.externalId))) AndAlso (RetornaSomenteNumero(subItemPedido.externalId).Length > 0))) Then
                    subItemPadrao.CodigoPDV = RetornaSomenteNumero(mCstr(subItemPedido.externalId))
                  Else
                    subItemPadrao.CodigoPDV = ""
                  End If
                  If Mid(mCstr(subItemPedido.externalId).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(subItemPedido.externalId)) And RetornaSomenteNumero(mCstr(subItemPedido.externalId)).Length > 0 Then
                    IndiceAgru = IndiceAgru + 1
                  End If
                  subItemPadrao.IndiceAgru = Chr(IndiceAgru)
                  ' The quantity is kept as sent, and ValorTotal is the unit price times that quantity.
                  subItemPadrao.Quantidade = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.quantity, False)))
                  If itemPadrao.ValorTotal = 0 Then
                    If mCdec(RetornaValorFormatado(subItemPedido.price, False)) > 0 Then
                      subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.price, False)))
                    ElseIf mCdec(RetornaValorFormatado(subItemPedido.unitPrice, False)) > 0 Then
                      subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.unitPrice, False)))
                    ElseIf mCdec(RetornaValorFormatado(subItemPedido.totalPrice, False)) > 0 And mCdec(subItemPedido.quantity) > 0 Then
                      subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.totalPrice, False)) / mCdec(subItemPedido.quantity))
                    ElseIf mCdec(RetornaValorFormatado(subItemPedido.total, False)) > 0 And mCdec(subItemPedido.quantity) > 0 Then
                      subItemPadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(subItemPedido.total, False)) / mCdec(subItemPedido.quantity))
                    End If
                    subItemPadrao.ValorTotal = subItemPadrao.PrecoUnitario * subItemPadrao.Quantidade
                  End If
                  subItemPadrao.IdVinculo = Indice
                  subItemPadrao.Nome = mCstr(subItemPedido.name)
                  subItemPadrao.Descricao = mCstr(subItemPedido.name)

                  TSub.Add(subItemPadrao)
                End If
              Next
            End If
            ' ListaSubItens is assigned only when at least one subitem entry was produced.
            ' Otherwise it keeps its default.
            If TSub IsNot Nothing Then
              If TSub.Count > 0 Then
                itemPadrao.ListaSubItens = TSub
              End If
            End If

            TItemPadrao.Add(itemPadrao)
          Next

        Next
        Dim XItemPadrao As New ItemPadrao
        ' All units from every item are collected first. AlinhaRegistrosItensPadrao then runs over
        ' the full list, and GeraRegistrosMoventra uses the list as the alignment call leaves it.
        XItemPadrao.AlinhaRegistrosItensPadrao(TItemPadrao, "", False)

        ' TMoventra is assigned only when the order has an items list. With no items, the caller's
        ' list stays as passed.
        TMoventra = XItemPadrao.GeraRegistrosMoventra(TItemPadrao, XEntrega.CLIENTE, True)

      End If

    Catch ex As Exception

    End Try
  End Function


End Class
End Namespace
