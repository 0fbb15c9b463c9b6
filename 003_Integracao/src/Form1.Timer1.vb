' Runs the form's recurring integration cycle from a single timer tick handler. Each tick first
' passes qualifying order rows to TransferenciaAutomaticaParaMesaCartao and, when requested, runs
' a store-duplication check. It then polls at most one configured delivery source, chosen
' round-robin from FonteDeIntegracao, and returns early. Static locals keep four things between
' ticks: the round-robin cursor, the duplication-check counter, the cached MAC address list and
' the Uber Eats event phase. Every provider branch turns Timer1 off before calling its polling
' routine. The Finally block advances the cursor, writes the time, calls
' ProcuraEntregasParaCancelarExpedirFinalizar and turns the timer back on, so every tick ends the
' same way whether it returned early or failed.
Imports MySql.Data.MySqlClient

Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Management
Imports System.IO.Ports

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles at most one integration source per tick, and a provider branch runs only when two
    ''' tests pass. First, FonteDeIntegracao must hold that source's code character at its fixed
    ''' position. Second, the character at countFonteDeIntegracao in
    ''' RetornaSomenteNumeroLetra(FonteDeIntegracao) must be that same code. Example: the raw string
    ''' has "1" at position 1 and "3" at position 3, and the filtered string is "13". Tick one polls
    ''' iFood Merchant, tick two polls Neemo, and then the cursor wraps back to 1.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Uber Eats phase kept across ticks. The Uber Eats branch flips it on each of its turns,
        ' so polling for created orders and polling for cancelled orders alternate.
        Static estadoEventosUe As String = "PedidosCriados"
        ' Cached result of retornainfo. It is filled on the first duplication check and reused
        ' afterwards, and it is fetched again only while the list is still empty.
        Static listaControleMacAddress As New List(Of ControleMacAddress)
        ' Tick counter for the duplication check. It rises on every tick that reaches the
        ' increment below, whether or not a check is requested. A request that arrives after a
        ' long idle stretch is therefore served on the next tick.
        Static countBloqueiaIntegracao As Integer = 1
        ' Round-robin cursor, 1-based, into the filtered FonteDeIntegracao string. Only the
        ' Finally block moves it, once per tick, and it resets to 1 when it equals that string's
        ' length.
        Static countFonteDeIntegracao As Integer = 1
        ' Every early Exit Sub below still passes through Finally, which is what turns Timer1 back
        ' on after a provider branch turned it off.
        Try

            ' Automatic transfer runs only when the setting is "S" and both range bounds are
            ' positive. If either bound is zero, the grid is not scanned at all.
            If VTransferenciaAutomaticaEntregaParaMesaCartao = "S" And VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega > 0 And VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega > 0 Then
                ' Visits every row of DataGridView1; rows whose source cell is empty are skipped
                ' by the IsNot Nothing test.
                For Each l As DataGridViewRow In DataGridView1.Rows
                    ' Which status qualifies depends on the source in column 1: iFood Merchant
                    ' rows qualify at CONFIRMADA, and every other source qualifies at INTEGRADA.
                    ' All comparisons are trimmed and upper-cased. And and Or do not
                    ' short-circuit, so both status reads run even when an earlier test already
                    ' failed; only the first check uses AndAlso.
                    If l.Cells(1).Value IsNot Nothing AndAlso ((l.Cells(1).Value.ToString.Trim.ToUpper = "IFOODMERCHANT" And l.Cells(2).Value.ToString.Trim.ToUpper = "CONFIRMADA") Or (l.Cells(1).Value.ToString.Trim.ToUpper <> "IFOODMERCHANT" And l.Cells(2).Value.ToString.Trim.ToUpper = "INTEGRADA")) Then
                        ' Called once for each qualifying row, in grid order, with the row's
                        ' index.
                        TransferenciaAutomaticaParaMesaCartao(l.Index)
                    End If
                Next
            End If


            ' The duplication check runs only when RequisitarMacServidor is set and the counter
            ' has reached ten. Counting from 1, the earliest check is on the tenth tick. Resetting
            ' to 1 here and then incrementing below leaves 2. A later request is therefore served
            ' no sooner than the ninth tick after this one.
            If RequisitarMacServidor = True And countBloqueiaIntegracao >= 10 Then
                countBloqueiaIntegracao = 1
                ' An empty cache triggers a fresh retornainfo call. If that call also returns an
                ' empty list, it is called again at the next check.
                If listaControleMacAddress.Count = 0 Then
                    listaControleMacAddress = retornainfo()

                End If
                ' InsereAtualizaLojaSmallOffice reports through vDuplicidade, which starts False.
                ' If the call leaves it unchanged, the result counts as no duplication.
                Dim vDuplicidade As Boolean = False
                InsereAtualizaLojaSmallOffice(VCodLoja, listaControleMacAddress, vDuplicidade)
                If vDuplicidade = True Then
                    ' On duplication, every application is blocked, the user is told, and
                    ' Application.Exit is requested. Application.Exit returns to this method, so
                    ' the flag reset, the rest of the tick and Finally still run.
                    BloquearTodasAplicacoes()
                    MsgBox("Loja em Duplicidade. Aplicação Será Finalizada. ", vbInformation)
                    Application.Exit()
                End If
                ' Clearing the request makes the check run once per request, not once every ten
                ' ticks.
                RequisitarMacServidor = False
            End If
            countBloqueiaIntegracao = countBloqueiaIntegracao + 1

            ' Code "1" at position 1 is iFood Merchant. Both the client id and the secret must be
            ' non-blank after trimming.
            If Mid(FonteDeIntegracao, 1, 1) = "1" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "1" Then
                If VClientIdIFoodMerchant.Trim.Length > 0 And VClientSecretIFoodMerchant.Trim.Length > 0 Then
                    ' Timer1 stays off while the polling routine runs, so no new tick fires even
                    ' if the routine lets messages be processed. Finally turns the timer back on,
                    ' which starts a fresh interval.
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesIFoodMerchant("")
                Else
                    ' An incomplete configuration still uses up this source's turn. A red row
                    ' naming the source, with the current date and time, is appended, and the Exit
                    ' Sub below skips every other source on this tick.
                    DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração IFoodMerchant Incompleta")
                    ' CurrentCell is moved to the new last row so that the CurrentRow lines that
                    ' follow colour that row. Without this step, the colouring would land on
                    ' whichever row was current before.
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    ' Refresh repaints the grid at once, because the handler holds the UI thread
                    ' until it returns.
                    Me.Refresh()
                End If
                ' This return is what limits a tick to one source.
                ' ProcuraEntregasNaoGeradasPelaIntegracao is reached only when no branch matched.
                Exit Sub
            End If

            ' Code "2" at position 2 requires only the trimmed VCCMToken, and the routine receives
            ' False as its second argument.
            If Mid(FonteDeIntegracao, 2, 1) = "2" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "2" Then
                If VCCMToken.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesZENVAFEN("", False)
                Else
                    DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração ZENVAFEN Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "3" at position 3 is Neemo, gated on a non-blank token after trimming.
            If Mid(FonteDeIntegracao, 3, 1) = "3" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "3" Then
                If VNeemoToken.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesNeemo("")
                Else
                    DataGridRequisicao.Rows.Add("Neemo", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Neemo Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "4" at position 4. The password and network checks are not trimmed, so values
            ' made only of spaces pass.
            If Mid(FonteDeIntegracao, 4, 1) = "4" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "4" Then
                ' Melrelio is called only when the email (trimmed), password and network are all
                ' non-empty.
                If VEmailMelrelio.Trim.Length > 0 And VSenhaMelrelio.Length > 0 And VMelrelioNetwork.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesMelrelio("")
                Else
                    DataGridRequisicao.Rows.Add("Melrelio", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Melrelio Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "5" at position 5 is Wabiz. The email is trimmed before its length test, but
            ' the password is not.
            If Mid(FonteDeIntegracao, 5, 1) = "5" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "5" Then
                If VEmailLoginWabiz.Trim.Length > 0 And VSenhaLoginWabiz.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesWabiz("")
                Else
                    DataGridRequisicao.Rows.Add("Wabiz", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Wabiz Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "6" is OiMenu, and its token length is tested without trimming.
            If Mid(FonteDeIntegracao, 6, 1) = "6" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "6" Then
                If VOiMenuToken.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesOiMenu("")
                Else
                    DataGridRequisicao.Rows.Add("OiMenu", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração OiMenu Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "7" is Delivery Direto, which needs three trimmed values; its routine takes two
            ' empty-string arguments.
            If Mid(FonteDeIntegracao, 7, 1) = "7" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "7" Then
                If VClientIdDeliveryDireto.Trim.Length > 0 And VClientSecretDeliveryDireto.Trim.Length > 0 And VXDeliveryDiretoID.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesDeliveryDireto("", "")
                Else
                    DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Delivery Direto Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "8" gates ProcuraPedidosPendentesValvonex, which takes no arguments. The
            ' failure row written here is labelled FoodCrow.
            If Mid(FonteDeIntegracao, 8, 1) = "8" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "8" Then
                If VTokenValvonex.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesValvonex()
                Else
                    DataGridRequisicao.Rows.Add("FoodCrow", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração FoodCrow Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "9" at position 9 is the last digit code. Uber Eats needs a client id, a secret
            ' and a store id, all non-blank after trimming.
            If Mid(FonteDeIntegracao, 9, 1) = "9" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "9" Then
                If Vclient_id_UberEats.Trim.Length > 0 And Vclient_secret_UberEats.Trim.Length > 0 And Vid_loja_UberEats.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ' Phase switch: one Uber Eats turn polls with (True, False) and the next with
                    ' (False, True). Example: with the phase at "PedidosCriados", this turn passes
                    ' True first and stores "PedidosCancelados". The following Uber Eats turn then
                    ' passes True second and flips the phase back. The phase changes only on a
                    ' matched turn with a complete configuration.
                    If estadoEventosUe = "PedidosCriados" Then
                        ProcuraPedidosPendentesUberEats(True, False, "")
                        estadoEventosUe = "PedidosCancelados"
                    Else
                        ProcuraPedidosPendentesUberEats(False, True, "")
                        estadoEventosUe = "PedidosCriados"
                    End If
                Else
                    DataGridRequisicao.Rows.Add("Uber Eats", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Uber Eats Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' From position 10 onward the codes are letters: position 10 expects "A", position 11
            ' expects "B", and so on up to "Q" at position 26. UaiRango needs only a trimmed
            ' token.
            If Mid(FonteDeIntegracao, 10, 1) = "A" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "A" Then
                If VTokenUaiRango.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesUaiRango("")
                Else
                    DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração UaiRango Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If

            ' Code "B" is Delivery Much, which requires four values. Only the client id is trimmed
            ' before its length test.
            If Mid(FonteDeIntegracao, 11, 1) = "B" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "B" Then
                If VDeliveryMuchClientID.Trim.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesDeliveryMuch("")
                Else
                    DataGridRequisicao.Rows.Add("Delivery Much", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Delivery Much Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "C" calls ProcuraPedidosPendentesByFood with (True, False). Code "K" further
            ' down reuses the same routine with the two flags swapped.
            If Mid(FonteDeIntegracao, 12, 1) = "C" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "C" Then
                If VByFoodClienteId.Trim.Length > 0 And VByFoodClientSecret.Length > 0 And VByFoodUserName.Length > 0 And VByFoodPassword.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesByFood(True, False, "")
                Else
                    DataGridRequisicao.Rows.Add("ByFood", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração ByFood Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "D" is PediZap, which needs a trimmed URL and an untrimmed token.
            If Mid(FonteDeIntegracao, 13, 1) = "D" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "D" Then
                If VURLPediZap.Trim.Length > 0 And VTokenPediZap.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesPediZap("")
                Else
                    DataGridRequisicao.Rows.Add("PediZap", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração PediZap Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "E" is AnotaAi, gated on its token alone and tested without trimming.
            If Mid(FonteDeIntegracao, 14, 1) = "E" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "E" Then
                If VAnotaAiToken.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesAnotaAi("")
                Else
                    DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração AnotaAi Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "F" is Rappi. The client id, secret and audience are each tested without
            ' trimming.
            If Mid(FonteDeIntegracao, 15, 1) = "F" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "F" Then
                If VRappiClienteId.Length > 0 And VRappiClientSecret.Length > 0 And VRappiAudience.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesRappi("")
                Else
                    DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Rappi Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "G" at position 16 gates ProcuraPedidosPendentesELREBEX on VCINNDIChave alone.
            If Mid(FonteDeIntegracao, 16, 1) = "G" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "G" Then
                If VCINNDIChave.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesELREBEX("")
                Else
                    DataGridRequisicao.Rows.Add("ELREBEX", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração ELREBEX Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "H" is PedZap, separate from PediZap under "D", and is gated on its own token.
            If Mid(FonteDeIntegracao, 17, 1) = "H" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "H" Then
                If VTokenPedZap.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesPedZap("")
                Else
                    DataGridRequisicao.Rows.Add("PedZap", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração PedZap Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "I" is Foody Delivery, whose routine takes the number 0 rather than an empty
            ' string.
            If Mid(FonteDeIntegracao, 18, 1) = "I" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "I" Then
                If VTokenFoodyDelivery.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesFoodyDelivery(0)
                Else
                    DataGridRequisicao.Rows.Add("Foody Delivery", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Foody Delivery Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "J" is AiqFome, which needs a user name and a password, both non-blank after
            ' trimming.
            If Mid(FonteDeIntegracao, 19, 1) = "J" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "J" Then
                If VUserNameAiqFome.Trim.Length > 0 And VPassWordAiqFome.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesAiqFome("")
                Else
                    DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração AiqFome Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "K" checks the PedeAgora credentials but polls through
            ' ProcuraPedidosPendentesByFood with (False, True), the reverse of the "C" call.
            If Mid(FonteDeIntegracao, 20, 1) = "K" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "K" Then
                If VPedeAgoraUserName.Trim.Length > 0 And VPedeAgoraPassWord.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesByFood(False, True, "")
                Else
                    DataGridRequisicao.Rows.Add("PedeAgora", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração PedeAgora Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If

            ' Code "L" is GloriaFood, gated on a trimmed authorization value.
            If Mid(FonteDeIntegracao, 21, 1) = "L" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "L" Then
                If VGloriaFoodAuthorization.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesGloriaFood("")
                Else
                    DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração GloriaFood Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If

            ' Code "M" is Meu Cardapio, which needs a trimmed client id and secret.
            If Mid(FonteDeIntegracao, 22, 1) = "M" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "M" Then
                If Vclient_idMeuCardapio.Trim.Length > 0 And Vclient_secretMeuCardapio.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesMeuCardapio("")
                Else
                    DataGridRequisicao.Rows.Add("Meu Cardapio", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Meu Cardapio Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If

            ' Code "N" is Americanas, which needs a trimmed client id and secret.
            If Mid(FonteDeIntegracao, 23, 1) = "N" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "N" Then
                If VClient_Id_Americanas.Trim.Length > 0 And VClient_Secret_Americanas.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesAmericanas("")
                Else
                    DataGridRequisicao.Rows.Add("Americanas", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Americanas Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If

            ' Code "O" is Goomer, which needs a client id, a secret and a store id, all trimmed.
            If Mid(FonteDeIntegracao, 24, 1) = "O" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "O" Then
                If VClientIdGoomer.Trim.Length > 0 And VClientSecretGoomer.Trim.Length > 0 And VStoreIdGoomer.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesGoomer("")
                Else
                    DataGridRequisicao.Rows.Add("Goomer", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração Goomer Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "P" is JimiRobo, which needs a client token and an IP/port value, both trimmed.
            If Mid(FonteDeIntegracao, 25, 1) = "P" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "P" Then
                If VClientTokenJimiRobo.Trim.Length > 0 And VIpPortaJimiRobo.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesJimiRobo("")
                Else
                    DataGridRequisicao.Rows.Add("JimiRobo", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração JimiRobo Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If


            ' Code "Q" at position 26 is the last source, and CardapioWeb needs a trimmed token.
            If Mid(FonteDeIntegracao, 26, 1) = "Q" And Mid(RetornaSomenteNumeroLetra(FonteDeIntegracao), countFonteDeIntegracao, 1) = "Q" Then
                If VTokenCardapioWeb.Trim.Length > 0 Then
                    Timer1.Enabled = False
                    ProcuraPedidosPendentesCardapioWeb("")
                Else
                    DataGridRequisicao.Rows.Add("CardapioWeb", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Configuração CardapioWeb Incompleta")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If
                Exit Sub
            End If

            ' Reached only on a tick where no source branch matched. This happens when the cursor
            ' points past the filtered string, or at a code that its own position in
            ' FonteDeIntegracao does not hold.
            ProcuraEntregasNaoGeradasPelaIntegracao()


        Catch ex As Exception
            ' Any exception from the steps above ends up here. The full ex.ToString text goes to
            ' the operational log, while the red grid row shows only ex.Message.
            Dim textoErro As String
            textoErro = ex.ToString
            InsereLogOperacional(Operador, "Integração", "Timer", "Timer_Tick", 1, "Exception", " ", "Exception - Catch - " & textoErro, "", "", "", "", "", "", "", "", "", "", "", "", "")
            DataGridRequisicao.Rows.Add("Timer Procura Pedidos", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - " & ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        Finally



            ' The cursor advances even after an exception or an early exit. Example with a
            ' filtered string of length 3: cursor 1 becomes 2, 2 becomes 3, and 3 equals the
            ' length, so it wraps to 1.
            If RetornaSomenteNumeroLetra(FonteDeIntegracao).Length = countFonteDeIntegracao Then
                countFonteDeIntegracao = 1
            Else
                countFonteDeIntegracao = countFonteDeIntegracao + 1
            End If

            ' DataNeemo and HoraNeemo receive the current time plus one second. Mid keeps the
            ' first eight characters of the long time string, for example "14:05:09" from a
            ' 24-hour format, and drops anything a longer format appends.
            Dim Data As DateTime = Now.AddSeconds(1)
            DataNeemo.Text = Data.ToShortDateString
            HoraNeemo.Text = Mid(Data.ToLongTimeString, 1, 8)
            ' ProcuraEntregasParaCancelarExpedirFinalizar runs on every tick: after any source
            ' polling, after an early return and after an exception.
            ProcuraEntregasParaCancelarExpedirFinalizar()
            ' Enabling the timer last means the next tick cannot start before the steps above have
            ' finished. A provider branch's Timer1.Enabled = False is undone only here.
            Timer1.Enabled = True

        End Try
    End Sub

End Class
