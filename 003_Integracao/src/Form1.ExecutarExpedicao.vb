Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security
Imports System.Math
Imports Newtonsoft.Json.Linq
Imports System.Management
Imports System.Drawing.Printing

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Dispatches every ticked grid row to the courier given by CodigoEntregador. Returns True only
    ''' when no processed row failed dispatch or had an ineligible status. The two ByRef strings are
    ''' appended to only when a row produces a message. With no ticked rows they come back exactly as
    ''' the caller passed them, and the result is True.
    ''' </summary>
    Public Function ExecutarExpedicao(ByVal CodigoEntregador As Long, ByRef RetornoOperacao As String, ByRef RetornoErroOperacao As String) As Boolean

        ' The For upper bound, Rows.Count - 1, is evaluated once when the loop starts. With an
        ' empty grid it is -1, so the body never runs, the function returns True and both ByRef
        ' strings are untouched.
        Dim Count As Integer
        ' Boolean locals start as False in Visual Basic, so Confirmar is set to True explicitly
        ' before the loop. Without that step, a call with no ticked rows would return False
        ' instead of True.
        Dim Confirmar As Boolean

        ' Starts True and is only ever set to False, so one failing or ineligible row makes the
        ' whole call return False even if every other row was dispatched. Skipped rows leave it
        ' unchanged, such as an unlisted platform or a lookup that returns Nothing.
        Confirmar = True

        ' When the caller passes plain variables for the two ByRef strings, text appended for rows
        ' handled before an exception stays in them. Those arguments refer to the caller's own
        ' storage, and the rethrow below does not clear them.
        Try

            ' Rows are visited top to bottom and each is dispatched as it is reached. Nothing is
            ' undone if a later row fails or throws. The loop addresses rows by position, so the
            ' grid must not be re-sorted, filtered or reloaded while it runs.
            For Count = 0 To DataGridView1.Rows.Count - 1 Step 1

                ' A row is processed only when column 0 is ticked. With a courier code above zero
                ' every ticked row qualifies. With code 0 the row must also have column 13 set,
                ' and a negative code matches no row. And and Or evaluate every operand, so column
                ' 13 is converted to Boolean on every row, not only when the code is 0.
                If DataGridView1.Rows(Count).Cells(0).Value And (CodigoEntregador > 0 Or (CodigoEntregador = 0 And DataGridView1.Rows(Count).Cells(13).Value)) Then

                    ' And does not short-circuit, so column 10 goes through ToString in each
                    ' platform test until one matches, whatever column 1 holds. A row whose
                    ' platform is not listed below, or whose column 10 is empty, gets no message
                    ' and does not affect the result. It is still unticked below. Adding a
                    ' platform means adding a whole new branch.
                    If DataGridView1.Rows(Count).Cells(1).Value = "IFoodMerchant" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' The value in column 10 is the only key handed to BuscaEntrega. The
                        ' platform text in column 1 is not passed, so the same lookup call serves
                        ' every branch.
                        Dim Detalhe As IFood = New IFood()
                        ' When the lookup returns Nothing the row is skipped with no message and
                        ' no change to the result.
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        ' Only Situacao is read from the looked-up object. The dispatch call
                        ' itself is driven by the row index, the platform text, the courier code
                        ' and column 3, not by anything else in Detalhe.
                        If Detalhe IsNot Nothing Then

                            ' This platform accepts status D or A. Every other platform below
                            ' accepts T, P or A instead, so a change to the allowed states must be
                            ' made in each branch.
                            If Detalhe.Situacao = "D" Or Detalhe.Situacao = "A" Then

                                ' Count is the row's current position in the grid, so the row
                                ' order must stay fixed until this call returns.
                                If ExpedirEntrega(Count, "IFoodMerchant", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    ' Each row's message is appended, ending in CR LF, so after the
                                    ' loop RetornoOperacao lists every successful row and
                                    ' RetornoErroOperacao every failed one.
                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - IFoodMerchant " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    ' A failed dispatch marks the whole call as failed, but the
                                    ' loop carries on with the next row.
                                    Confirmar = False
                                    ' Example: with column 8 holding 1234, the text added is
                                    ' "Operação Não Efetuada Na Entrega - IFoodMerchant - 1234"
                                    ' followed by CR LF. The success form above has no hyphen
                                    ' before the number, and reads "IFoodMerchant 1234".
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - IFoodMerchant - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                ' Example: a row whose lookup returns status T would be dispatched
                                ' on every other platform below. Here, for IFoodMerchant, it lands
                                ' in this Else, adds the eligibility message and sets the result
                                ' to False.
                                Confirmar = False
                                ' No dispatch is attempted for a row in a status outside the
                                ' accepted set. The message identifies the row by its column 8
                                ' value.
                                RetornoErroOperacao &= "Entrega - IFoodMerchant - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada, Confirmada, Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Neemo" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' Each branch repeats the same platform literal in its test, its
                        ' ExpedirEntrega call and all three messages. Renaming a platform means
                        ' changing every occurrence inside its branch, or the messages and the
                        ' call will name different platforms.
                        Dim Detalhe As IFood = New IFood()
                        ' Each branch declares its own Detalhe inside its own block, so the name
                        ' can be reused down the chain without clashing. A status from an earlier
                        ' row can never carry over to a later one.
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        ' The status that decides eligibility is whatever BuscaEntrega returns
                        ' when the row is reached. No status value is read from the grid for this
                        ' decision.
                        If Detalhe IsNot Nothing Then

                            ' From here down every platform uses the same rule. Status T, P or A
                            ' is eligible, and any other status produces the eligibility message
                            ' and sets the result to False.
                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' Apart from the platform name, every branch calls ExpedirEntrega
                                ' with the same arguments. These are the row index, the fixed text
                                ' Button7, the courier code, column 3 passed through mCint with 0
                                ' as its second argument, and an empty last string.
                                If ExpedirEntrega(Count, "Neemo", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    ' Example: with column 8 holding 57, this adds "Operação
                                    ' Efetuada Com Sucesso Na Entrega - Neemo 57" plus CR LF to
                                    ' RetornoOperacao.
                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Neemo " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    ' A failed dispatch and an ineligible status both write to
                                    ' RetornoErroOperacao. The caller can tell them apart only by
                                    ' the wording of each line, not by which string changed.
                                    Confirmar = False
                                    ' Chr(13) & Chr(10) is the carriage-return line-feed pair, so
                                    ' each failed row becomes its own line when the caller shows
                                    ' the text.
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Neemo - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                ' Example: status D is accepted for IFoodMerchant, but it is
                                ' rejected here and on every later platform, so such a row reaches
                                ' this line.
                                Confirmar = False
                                ' This eligibility text differs from the IFoodMerchant one, which
                                ' also names Confirmada. Every later branch uses this shorter
                                ' wording.
                                RetornoErroOperacao &= "Entrega - Neemo - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "ZENVAFEN" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' Column 1 is compared with exact literals, so the cell must equal
                        ' ZENVAFEN as written for this branch to run. Any other spelling falls
                        ' through the rest of the chain.
                        Dim Detalhe As IFood = New IFood()
                        ' BuscaEntrega receives the cell's Value object as it is, not the ToString
                        ' result, even though the condition above checked the length of the string
                        ' form.
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            ' Or evaluates all three comparisons every time. Statuses T, P and A
                            ' all pass, and any other value, such as D or an empty status, goes to
                            ' the Else below.
                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' Anything other than True from ExpedirEntrega, including False,
                                ' is treated as a failed dispatch and leads to the failure
                                ' message.
                                If ExpedirEntrega(Count, "ZENVAFEN", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    ' The delivery is named in the message by column 8, while the
                                    ' lookup uses column 10 and the dispatch call uses column 3.
                                    ' What the user reads is therefore the column 8 value.
                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - ZENVAFEN " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - ZENVAFEN - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                ' The message does not include the status letter that was found.
                                ' The caller only learns that the row was outside the accepted
                                ' set, not which status it had.
                                RetornoErroOperacao &= "Entrega - ZENVAFEN - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Wabiz" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' Rows are dispatched one at a time inside the loop, so two Wabiz
                                ' rows ticked together lead to two separate ExpedirEntrega calls,
                                ' made in grid order.
                                If ExpedirEntrega(Count, "Wabiz", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Wabiz " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Wabiz - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                ' Each ineligible row adds exactly one line. With three ineligible
                                ' Wabiz rows ticked, RetornoErroOperacao grows by three lines and
                                ' the result is False.
                                RetornoErroOperacao &= "Entrega - Wabiz - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Delivery Direto" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' The literal contains a space, so column 1 must hold "Delivery Direto"
                        ' with one space between the words for this branch to match.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' The platform text passed to ExpedirEntrega includes the same
                                ' space, so it matches the column 1 value tested above.
                                If ExpedirEntrega(Count, "Delivery Direto", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Delivery Direto " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Delivery Direto - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - Delivery Direto - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Melrelio" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "Melrelio", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Melrelio " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Melrelio - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - Melrelio - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "UaiRango" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' With CodigoEntregador 0, this branch runs only for rows whose
                                ' column 13 passed the filter, and 0 is then passed on to
                                ' ExpedirEntrega unchanged.
                                If ExpedirEntrega(Count, "UaiRango", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - UaiRango " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - UaiRango - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - UaiRango - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Delivery Much" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' Like "Delivery Direto", this literal has a space and shares its first
                        ' word. Even so, only an exact match of the whole text selects either
                        ' branch.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "Delivery Much", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Delivery Much " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Delivery Much - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - Delivery Much - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "PediZap" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "PediZap", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - PediZap " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - PediZap - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - PediZap - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "AnotaAi" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "AnotaAi", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - AnotaAi " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    ' Every message ends with CR LF, so the caller can split the
                                    ' text on line breaks to count problem rows. For example, two
                                    ' lines means two rows failed or were ineligible.
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - AnotaAi - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - AnotaAi - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Rappi" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "Rappi", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Rappi " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Rappi - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                ' Example: a Rappi row with column 8 holding 88 and status X adds
                                ' "Entrega - Rappi - 88 Deve Estar Integrada e Não Expedida e Não
                                ' Finalizada" plus CR LF.
                                RetornoErroOperacao &= "Entrega - Rappi - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "PedZap" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' This PedZap branch is separate from PediZap above. A row spelled PediZap
                        ' never reaches it, and each branch names its own spelling in its
                        ' messages.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "PedZap", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - PedZap " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - PedZap - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - PedZap - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "ELREBEX" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' Messages accumulate in grid order, so the lines in each ByRef
                                ' string follow the rows from top to bottom.
                                If ExpedirEntrega(Count, "ELREBEX", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - ELREBEX " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - ELREBEX - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - ELREBEX - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "AiqFome" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                ' ExpedirEntrega is called only after the status check passes, so
                                ' an ineligible row never reaches it.
                                If ExpedirEntrega(Count, "AiqFome", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - AiqFome " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - AiqFome - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - AiqFome - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "ByFood" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "ByFood", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - ByFood " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - ByFood - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                ' Example: two ticked ByFood rows, one with status T that
                                ' dispatches and one with status X, give one line in each ByRef
                                ' string and a False result.
                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - ByFood - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "PedeAgora" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "PedeAgora", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - PedeAgora " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    ' Messages are appended with &=, so a caller that passes
                                    ' non-empty strings gets these lines added after its own text.
                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - PedeAgora - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - PedeAgora - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Meu Cardapio" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' The literal is "Meu Cardapio", with a space and no accent. Column 1 must
                        ' hold that exact text for this branch to run.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "Meu Cardapio", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Meu Cardapio " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Meu Cardapio - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - Meu Cardapio - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Goomer" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' Example: with courier code 5, a ticked Goomer row reaches this test
                        ' whatever column 13 holds, and 5 is the code ExpedirEntrega receives.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "Goomer", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Goomer " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Goomer - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - Goomer - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "Americanas" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' BuscaEntrega is called before any status is known. Every listed row with
                        ' a non-empty column 10 therefore costs one lookup, even if it turns out
                        ' to be ineligible.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "Americanas", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - Americanas " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - Americanas - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - Americanas - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    ElseIf DataGridView1.Rows(Count).Cells(1).Value = "CardapioWeb" And DataGridView1.Rows(Count).Cells(10).Value.ToString.Length > 0 Then

                        ' There are twenty platform tests, and CardapioWeb is the last. A
                        ' CardapioWeb row, or a row with an unlisted platform, has column 10
                        ' converted by ToString in all twenty conditions before the chain ends.
                        Dim Detalhe As IFood = New IFood()
                        Detalhe = BuscaEntrega(DataGridView1.Rows(Count).Cells(10).Value)

                        If Detalhe IsNot Nothing Then

                            If Detalhe.Situacao = "T" Or Detalhe.Situacao = "P" Or Detalhe.Situacao = "A" Then

                                If ExpedirEntrega(Count, "CardapioWeb", "Button7", CodigoEntregador, mCint(DataGridView1.Rows(Count).Cells(3).Value, 0), "") = True Then

                                    RetornoOperacao &= "Operação Efetuada Com Sucesso Na Entrega - CardapioWeb " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                Else

                                    Confirmar = False
                                    ' A new platform branch added after this one still gets its
                                    ' row unticked by the line after End If, with no extra code
                                    ' needed.
                                    RetornoErroOperacao &= "Operação Não Efetuada Na Entrega - CardapioWeb - " & DataGridView1.Rows(Count).Cells(8).Value & Chr(13) & Chr(10)

                                End If

                            Else

                                Confirmar = False
                                RetornoErroOperacao &= "Entrega - CardapioWeb - " & DataGridView1.Rows(Count).Cells(8).Value & " Deve Estar Integrada e Não Expedida e Não Finalizada" & Chr(13) & Chr(10)

                            End If

                        End If

                    End If

                    ' Runs for every row that passed the filter, whether it was dispatched,
                    ' failed, ineligible or skipped, so a failed row must be ticked again to retry
                    ' it. Ticked rows rejected by the column 13 test keep their tick.
                    DataGridView1.Rows(Count).Cells(0).Value = False

                End If

            Next

            ' Reached only when the loop finishes without an exception. If any row throws, this
            ' box and the ticks on all later rows stay as they were.
            CheckCFe.Checked = False

            ' True means no row reached a failure branch. It does not mean any row was actually
            ' dispatched.
            ExecutarExpedicao = (Confirmar)

        Catch ex As Exception

            ' Callers receive a plain Exception carrying only the original message, so they cannot
            ' catch by the original exception type. Rows before the one that threw have already
            ' been dispatched and unticked.
            Throw New Exception(ex.Message)

        End Try

    End Function

End Class
