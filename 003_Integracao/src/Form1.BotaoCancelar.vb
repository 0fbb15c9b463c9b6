' Lets an authorised operator cancel, in one pass, the deliveries ticked in DataGridView1 on the
' ordering platform each one came from. A password dialog fills the shared XFrmSenha, and
' RetornaSenhaCancelamentoEntrega checks it before any row is touched; one typed reason then
' serves all rows. Each ticked, not yet cancelled row is matched by its platform text to a branch
' that looks the delivery up with BuscaEntrega, checks its Situacao and calls CancelarEntrega with
' the row index. Outcomes are gathered into a success text and a failure text, and only one of the
' two is shown at the end. Timer1 stays off for the whole handler, while Timer2 runs only while a
' message box is open.
Imports MySql.Data.MySqlClient
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Management
Imports System.Net.Mail
Imports System.Security.Cryptography

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The steps run in a fixed order: permission first, then the empty-grid test, then the reason.
    ''' An operator without permission is never asked for a reason, and an empty grid never prompts
    ''' for one. The reason is asked once for the whole batch, not once per row.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' Turned off before anything else and turned back on only in the Finally block. Finally
        ' also runs on each Exit Sub and after an exception, so Timer1 cannot tick while the
        ' dialogs and cancellations are in progress.
        Timer1.Enabled = False
        Try
            ' Cleared before the dialog opens so the check below reads only what this prompt
            ' leaves in XFrmSenha, not an entry from an earlier prompt.
            XFrmSenha = ""
            Dim Senha As New FrmSenha
            ' The dialog's own timer is switched on before ShowDialog. ShowDialog is modal, so the
            ' permission check below waits until the dialog closes.
            Senha.Timer1.Enabled = True
            Senha.Text = "Senha Cancelar Entrega"
            Senha.ShowDialog()

            ' A False result ends the handler before the grid is read, so nothing is cancelled and
            ' no row is unticked.
            If RetornaSenhaCancelamentoEntrega(XFrmSenha) = False Then
                ' Timer2 is enabled just before and disabled just after every MsgBox in this
                ' method, so it runs only while a modal message is on screen.
                Timer2.Enabled = True
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação", , )
                Timer2.Enabled = False
                Exit Sub
            End If

            ' With no rows at all, the reason is never asked for and the Else branch at the end
            ' reports that no delivery exists.
            If DataGridView1.Rows.Count > 0 Then
                Dim I As Integer
                ' Starts True and is only ever set to False, by any failure path. It alone decides
                ' which of the two summary texts is shown after the loop.
                Dim ResultadoTotal As Boolean = True
                Dim Resultado As String = ""
                Dim MsgResultado As String = ""
                Dim Entrega As IFood
                ' InputBox returns an empty string when the operator presses Cancel. That gives a
                ' length of 0, so cancelling the prompt fails the check below and aborts the whole
                ' batch.
                Dim MotivoCancelamento As String = InputBox("Digite o Motivo", "Cancelamento")
                ' Trim runs before counting, so padding does not help. For example, "   abc      "
                ' counts as 3 characters and is rejected. Any text of 10 or more characters after
                ' trimming is accepted and sent with every cancellation in the batch.
                If MotivoCancelamento.Trim.Length < 10 Then
                    Timer2.Enabled = True
                    MsgBox("Motivo Deve Conter ao Menos 10 Caracteres", MsgBoxStyle.Critical, )
                    Timer2.Enabled = False
                    Exit Sub
                End If
                For I = 0 To DataGridView1.Rows.Count - 1
                    With DataGridView1
                        ' A row is processed only when its tick cell (0) is true and its status in
                        ' cell 2 is not CANCELADA in any letter case, since ToUpper is applied
                        ' before comparing. VB's And evaluates both sides, so cell 2 is read even
                        ' for unticked rows. Rows that fail this test are left as they are, tick
                        ' included.
                        If .Rows(I).Cells(0).Value And (.Rows(I).Cells(2).Value.ToString.ToUpper <> "CANCELADA") Then
                            ' Cell 1 holds the platform text, which is compared against each
                            ' branch name in turn. Cell 10 must be non-empty because it is the key
                            ' passed to BuscaEntrega. A row whose platform matches no branch, or
                            ' whose cell 10 is empty, is not cancelled and adds nothing to either
                            ' summary, but it is still unticked after the If chain.
                            If ((.Rows(I).Cells(1).Value = "IFoodMerchant") And (.Rows(I).Cells(10).Value.ToString.Length > 0)) Then
                                Entrega = New IFood
                                ' After this line the variable holds BuscaEntrega's result for the
                                ' key in cell 10, which may be Nothing.
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                ' When the lookup gives Nothing, the row is skipped silently. No
                                ' message is added and ResultadoTotal keeps its value.
                                If Entrega IsNot Nothing Then
                                    ' iFood Merchant deliveries may be cancelled in situations T,
                                    ' D or E; every other platform branch accepts only T or E. For
                                    ' example, a ticked Rappi row whose delivery is in D goes to
                                    ' its Else and is reported as not done, while an IFoodMerchant
                                    ' row in D is sent for cancellation.
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "D" Or Entrega.Situacao = "E" Then
                                        ' Every branch calls CancelarEntrega with the grid row
                                        ' index, the shared reason, its own platform text and the
                                        ' same trailing arguments: True, True and an empty string.
                                        ' The Boolean result alone decides which summary gets the
                                        ' line, and cell 8 names the delivery in either text.
                                        If CancelarEntrega(I, MotivoCancelamento, "IFoodMerchant", True, True, "") Then
                                            ' Appended, so the final success box names every
                                            ' cancelled delivery, one a line. Chr(13) & Chr(10) is
                                            ' a CR LF line break.
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - IFoodMerchant " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ' One failure anywhere in the batch is enough to
                                            ' switch the final box from the success list to the
                                            ' failure list.
                                            ResultadoTotal = False
                                            ' Also appended, so when several rows fail, every
                                            ' failure is reported.
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - IFoodMerchant - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ' A delivery that is found but is in a situation outside
                                        ' the allowed set counts as a failure, the same as a
                                        ' rejected cancellation.
                                        ResultadoTotal = False
                                        ' The explanatory note comes after the line break, so it
                                        ' appears on the line under the delivery's name.
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - IFoodMerchant - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "Neemo") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                ' This branch and each one down to CardapioWeb repeat the iFood
                                ' Merchant steps with their own platform text. Only the allowed
                                ' situations differ (T or E here). To change the rule for one
                                ' platform, edit its branch alone.
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        ' The platform string passed here is the same text tested
                                        ' against cell 1, so CancelarEntrega receives the name the
                                        ' grid shows.
                                        If CancelarEntrega(I, MotivoCancelamento, "Neemo", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - Neemo " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - Neemo - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - Neemo - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "ZENVAFEN") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "ZENVAFEN", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - ZENVAFEN " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - ZENVAFEN - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - ZENVAFEN - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "Wabiz") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "Wabiz", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - Wabiz " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - Wabiz - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - Wabiz - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "UberEats") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "UberEats", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - UberEats " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - UberEats - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - UberEats - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "UaiRango") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "UaiRango", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - UaiRango " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - UaiRango - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - UaiRango - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "Delivery Much") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "Delivery Much", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - Delivery Much " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - Delivery Much - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - Delivery Much - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "ByFood") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "ByFood", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - ByFood " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - ByFood - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - ByFood - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                                ' This branch, like the PediZap, PedeAgora, Meu Cardapio, Goomer
                                ' and CardapioWeb branches, unticks the row inside the branch. The
                                ' line after the If chain unticks every processed row again, so
                                ' the final state is the same for all platforms.
                                .Rows(I).Cells(0).Value = False
                            ElseIf (.Rows(I).Cells(1).Value = "PediZap") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "PediZap", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - PediZap " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - PediZap - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - PediZap - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                                .Rows(I).Cells(0).Value = False
                            ElseIf (.Rows(I).Cells(1).Value = "AnotaAi") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "AnotaAi", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - AnotaAi " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - AnotaAi - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - AnotaAi - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf .Rows(I).Cells(1).Value = "Rappi" And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "Rappi", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - Rappi " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - Rappi - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - Rappi - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf (.Rows(I).Cells(1).Value = "PedZap") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                ' "PedZap" and "PediZap" are separate branches matched by exact
                                ' text, so each spelling in cell 1 reaches only its own branch.
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "PedZap", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - PedZap " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - PedZap - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - PedZap - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf .Rows(I).Cells(1).Value = "ELREBEX" And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "ELREBEX", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - ELREBEX " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - ELREBEX - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - ELREBEX - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                            ElseIf .Rows(I).Cells(1).Value = "PedeAgora" And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "PedeAgora", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - PedeAgora " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - PedeAgora - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - PedeAgora - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                                .Rows(I).Cells(0).Value = False
                            ElseIf (.Rows(I).Cells(1).Value = "Meu Cardapio") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        ' "Meu Cardapio", with the space, is what is matched in
                                        ' cell 1 and passed to CancelarEntrega, while both summary
                                        ' texts print it as MeuCardapio.
                                        If CancelarEntrega(I, MotivoCancelamento, "Meu Cardapio", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - MeuCardapio " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - MeuCardapio - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - MeuCardapio - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                                .Rows(I).Cells(0).Value = False
                            ElseIf (.Rows(I).Cells(1).Value = "Goomer") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "Goomer", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - Goomer " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - Goomer - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - Goomer - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                                .Rows(I).Cells(0).Value = False
                            ElseIf (.Rows(I).Cells(1).Value = "CardapioWeb") And (.Rows(I).Cells(10).Value.ToString.Length > 0) Then
                                Entrega = New IFood
                                Entrega = BuscaEntrega(.Rows(I).Cells(10).Value)
                                If Entrega IsNot Nothing Then
                                    If Entrega.Situacao = "T" Or Entrega.Situacao = "E" Then
                                        If CancelarEntrega(I, MotivoCancelamento, "CardapioWeb", True, True, "") Then
                                            Resultado &= "Operação Efetuada Com Sucesso Na Entrega - CardapioWeb " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        Else
                                            ResultadoTotal = False
                                            MsgResultado &= "Operação Não Efetuada Na Entrega - CardapioWeb - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10)
                                        End If
                                    Else
                                        ResultadoTotal = False
                                        MsgResultado &= "Operação Não Efetuada Na Entrega - CardapioWeb - " & .Rows(I).Cells(8).Value & Chr(13) & Chr(10) & "Entrega Deve Estar Integrada e Não Finalizada"
                                    End If
                                End If
                                .Rows(I).Cells(0).Value = False
                            End If
                            ' Runs for every row that passed the tick and status test, whichever
                            ' branch ran or if none did. Each processed row therefore ends
                            ' unticked, and a second click will not send it again unless the
                            ' operator ticks it anew.
                            .Rows(I).Cells(0).Value = False
                        End If
                    End With
                Next I


                ' The summary appears only after the loop, so the operator sees one box for the
                ' whole batch rather than one per row.
                Timer2.Enabled = True
                ' With any failure, the successes are not shown at all. For example, ticked rows A
                ' (IFoodMerchant in D, cancelled) and B (Rappi in D) leave ResultadoTotal False,
                ' so the box lists only B with its "Integrada e Não Finalizada" note. If no row
                ' was ticked, or every ticked row was skipped, ResultadoTotal stays True and the
                ' information box shows an empty Resultado.
                If ResultadoTotal = True Then
                    MsgBox(Resultado, MsgBoxStyle.Information, )
                Else
                    ' Shown with the critical icon. It lists failed or refused rows only, each
                    ' refused row followed by its situation note.
                    MsgBox(MsgResultado, MsgBoxStyle.Critical, )
                End If
                Timer2.Enabled = False
            Else
                Timer2.Enabled = True
                ' Reached only when the grid has no rows at all. A grid that has rows but none
                ' ticked goes through the loop instead.
                MsgBox("Nenhuma Entrega Existente Para Esta Operação", MsgBoxStyle.Critical, )
                Timer2.Enabled = False
            End If
        Catch EX As Exception
            ' Any exception raised while reading cells or cancelling ends the batch. Rows handled
            ' before it stay cancelled and unticked, later rows are left as they were, and no
            ' summary box appears, only the exception message.
            Timer2.Enabled = True
            MsgBox(EX.Message)
            Timer2.Enabled = False
        Finally
            ' Restores Timer1 on every way out: the normal end, each Exit Sub above, and after the
            ' Catch.
            Timer1.Enabled = True
        End Try
    End Sub

End Class
