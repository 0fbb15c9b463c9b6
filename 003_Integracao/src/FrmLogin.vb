Imports System.Data.SqlClient

''' <summary>
''' Login form for the integration program. On load it reads command-line tokens and the machine's
''' MAC address, pre-selects the delivery-integration checkboxes from stored credentials, and loads
''' company and printer data. On login it checks the operator's password, enforces the stored
''' integration limit, stores the session globals and opens Form1.
''' </summary>
Public Class FrmLogin

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' All three browser flags are cleared first, so at most one is set, following the first
        ' checked radio button in order. If no radio is checked, all three stay False.
        XRGoogleChrome = False : XRMozilla = False : XRMicrosoftEdge = False
        If RGoogleChome.Checked Then
            XRGoogleChrome = True
        ElseIf RMozilla.Checked Then
            XRMozilla = True
        ElseIf RMicrosoftEdge.Checked Then
            XRMicrosoftEdge = True
        End If

        ' A single command and connection serve every query in this handler; the Finally block
        ' closes the connection on each exit path, including the early Exit Sub returns.
        Dim DbCommand As New SqlCommand
        Dim XContaIntegracao As Integer = 0

        Try
            DbCommand.Connection = New SqlConnection(ConexaoTaltatix)

            ' FonteDeIntegracao is a fixed-position string with one character per integration
            ' checkbox, in the order below: the integration's code when checked, or a space when
            ' not. Codes "1" to "9" come first, then "A" to "Q", for 26 characters in all.
            ' Example: only iFood and Rappi checked gives "1" at position 1, "F" at position 15,
            ' spaces elsewhere, and XContaIntegracao = 2.
            FonteDeIntegracao = ""
            If CheckIFood.Checked = True Then
                FonteDeIntegracao &= "1"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckZENVAFEN.Checked = True Then
                FonteDeIntegracao &= "2"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckNeemo.Checked = True Then
                FonteDeIntegracao &= "3"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckMelrelio.Checked = True Then
                FonteDeIntegracao &= "4"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckWabiz.Checked = True Then
                FonteDeIntegracao &= "5"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckOiMenu.Checked = True Then
                FonteDeIntegracao &= "6"
                XContaIntegracao += 1
                ' UtilizaOimenu is only ever set to True here; this handler never clears it.
                UtilizaOimenu = True
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckDeliveryDireto.Checked = True Then
                FonteDeIntegracao &= "7"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckValvonex.Checked = True Then
                FonteDeIntegracao &= "8"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If
            If CheckUberEats.Checked = True Then
                FonteDeIntegracao &= "9"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            '---------------------
            If CheckUaiRango.Checked = True Then
                ' As with OiMenu, UtilizaUaiRango is set only when the box is checked and is not
                ' reset here.
                FonteDeIntegracao &= "A"
                XContaIntegracao += 1
                'vai utilizar pra tirar pedido que ja foi utilizado aqui com o por exemplo o delivery direto.
                UtilizaUaiRango = True
            Else
                FonteDeIntegracao &= " "
            End If
            '---------------------
            If CheckDeliveryMuch.Checked = True Then
                FonteDeIntegracao &= "B"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckByFood.Checked = True Then
                FonteDeIntegracao &= "C"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If


            If CheckPediZap.Checked = True Then
                FonteDeIntegracao &= "D"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckAnotaAi.Checked = True Then
                FonteDeIntegracao &= "E"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckRappi.Checked = True Then
                FonteDeIntegracao &= "F"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckELREBEX.Checked = True Then
                FonteDeIntegracao &= "G"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckPedZap.Checked = True Then
                FonteDeIntegracao &= "H"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckFoodyDelivery.Checked = True Then
                FonteDeIntegracao &= "I"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckAiqFome.Checked = True Then
                FonteDeIntegracao &= "J"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If


            If CheckPedeAgora.Checked = True Then
                FonteDeIntegracao &= "K"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckGloriaFood.Checked = True Then
                FonteDeIntegracao &= "L"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckMeuCardapio.Checked = True Then
                FonteDeIntegracao &= "M"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckAmericanas.Checked = True Then
                FonteDeIntegracao &= "N"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckGoomer.Checked = True Then
                FonteDeIntegracao &= "O"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckJimiRobo.Checked = True Then
                FonteDeIntegracao &= "P"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            If CheckCardapioWeb.Checked = True Then
                FonteDeIntegracao &= "Q"
                XContaIntegracao += 1
            Else
                FonteDeIntegracao &= " "
            End If

            ' The code list above is built before the connection opens, so XContaIntegracao is
            ' final when the limit check below reads it.
            DbCommand.Connection.Open()

            ' The operator code comes from TxLogin through mCint with a default of 0;
            ' TxLogin_KeyPress already limits typing to digits.
            DbCommand.CommandText = "select Senha,Nome,CodLoja From Vendas where Codigo=" & mCint(TxLogin.Text, 0)

            'Precisa disso para somente apos fechar o dataread de dentro, aqui poder fechar a conexao...conforme documentacao do sql
            Using ReaderOperador As SqlDataReader = DbCommand.ExecuteReader

                ' Only the first returned row is read, so a duplicate Codigo in Vendas would use
                ' whichever row the server returns first.
                If ReaderOperador.HasRows = True Then
                    ReaderOperador.Read()

                    ' A NULL password always fails. Otherwise both the stored and the typed
                    ' password are trimmed before they are compared, so surrounding spaces are
                    ' ignored on both sides.
                    If IsDBNull(ReaderOperador("Senha")) OrElse mCstr(ReaderOperador("Senha")).Trim <> TxSenha.Text.Trim() Then
                        MsgBox("Senha Incorreta", MsgBoxStyle.Critical, "Login")
                        TxLogin.Focus()
                        ' The reader is closed before leaving; the Finally block then closes the
                        ' connection.
                        ReaderOperador.Close()
                        Exit Sub
                    End If
                    Operador = TxLogin.Text
                    NomeOperador = mCstr(ReaderOperador("Nome"))
                    VCodLoja = mCint(ReaderOperador("Codloja"), 0)

                    ' This reader must be closed before the same command runs ExecuteReader again
                    ' below, because a SqlConnection without MARS allows only one open data reader
                    ' at a time.
                    ReaderOperador.Close()

                    ' The integration limit is checked only for stores whose CodLoja is 5 or more;
                    ' lower codes skip it.
                    If VCodLoja >= 5 Then
                        ' Character 17 of Config.SqlServer holds the highest allowed number of
                        ' integrations. Example: if that character is "3" and four boxes are
                        ' checked, 3 < 4, so the message reports 3 and the application exits.
                        DbCommand.CommandText = "Select Substring(SqlServer,17,1) From Config"

                        Using Boneco3 As SqlDataReader = DbCommand.ExecuteReader
                            If Boneco3.HasRows Then
                                Boneco3.Read()
                                If mCint(Boneco3.Item(0), 0) < XContaIntegracao Then
                                    MsgBox("Qtde de Integrações Utilizadas é Maior que Integrações Homologadas. Favor Adequar em " &
                                           Boneco3.Item(0).ToString.Trim & " Integração(ões)", MsgBoxStyle.Critical)
                                    Boneco3.Close()
                                    Me.Finalize()
                                    Application.Exit()
                                    Exit Sub
                                End If
                                Boneco3.Close()
                            End If
                        End Using
                    End If

                    ' The printer path from ComboBox1 is taken only when CheckImpressao is
                    ' unchecked; otherwise CaminhoImpressora keeps its earlier value.
                    If CheckImpressao.Checked = False Then
                        CaminhoImpressora = ComboBox1.Text
                    End If

                    ' ComboBox2 items are built in FrmLogin_Load as "Numero - Nome", so the part
                    ' before " - " is the printer number. Example: "2 - Cozinha" gives "2". Empty
                    ' text gives an empty first element, which falls back to "1".
                    NumeroImpressoraParaImpressaoComandoEntrega = Split(ComboBox2.Text, " - ")(0).Trim
                    If NumeroImpressoraParaImpressaoComandoEntrega.Length = 0 Then
                        NumeroImpressoraParaImpressaoComandoEntrega = "1"
                    End If

                    Dim Form1 As New Form1

                    ' CheckBox1 can only stay checked after the restricted-password check in
                    ' CheckBox1_CheckedChanged. It opens Form1 in manual mode: the import timer is
                    ' off, the button reads "Iniciar", and the Neemo date and hour fields are
                    ' editable.
                    If CheckBox1.Checked = True Then
                        IntegrarPedidos = False
                        Form1.CheckBox1.Checked = True
                        Form1.Timer1.Enabled = False
                        Form1.Button1.Text = "Iniciar"
                        Form1.DataNeemo.Enabled = True
                        Form1.HoraNeemo.Enabled = True
                    End If

                    ' The date is used only if it contains digits and IsDate accepts it; a valid
                    ' date gets " 00:00:00" appended. Otherwise the field is reset to today and
                    ' today's short date is used with no time appended.
                    If RetornaSomenteNumero(DataProcuraPedido.Text).Length > 0 AndAlso IsDate(DataProcuraPedido.Text) Then
                        Form1.DataInicialImportacaoDePedidos = DataProcuraPedido.Text & " 00:00:00"
                    Else
                        DataProcuraPedido.Text = Now.ToShortDateString
                        Form1.DataInicialImportacaoDePedidos = Now.ToShortDateString
                    End If

                    ' Form1's Neemo date and hour always start at today, midnight, whatever date
                    ' was typed above.
                    Form1.DataNeemo.Text = Now.ToShortDateString
                    Form1.HoraNeemo.Text = "00:00:00"

                    Form1.Show()

                    ' The login form is hidden rather than closed, and the handler returns without
                    ' showing another message.
                    Me.Hide()

                    Exit Sub
                Else
                    ' No Vendas row matched the code; focus returns to the login box so the user
                    ' can retry.
                    MsgBox("Codigo Incorreto", MsgBoxStyle.Critical, "Login")
                    TxLogin.Focus()
                End If

            End Using

        Catch ex As SqlException
            ' Both catch blocks rethrow a plain Exception that carries only the message, so
            ' callers see neither the original exception type nor its stack trace.
            Throw New Exception(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Runs on every path, including the early Exit Sub after a wrong password or a failed
            ' limit check.
            If DbCommand.Connection.State = ConnectionState.Open Then
                DbCommand.Connection.Close()
            End If
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Closing the form and calling Application.Exit ends the whole application, not just the
        ' login form.
        Me.Close()
        Application.Exit()
    End Sub

    Private Sub FrmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim Paramentos As String() = Environment.GetCommandLineArgs()
        Dim listaTemp As String()

        Dim DbCommand As New SqlCommand

        ' Arguments are parsed only when there is more than the executable path itself.
        If Environment.GetCommandLineArgs.Length > 1 Then

            For Each D As String In Environment.GetCommandLineArgs()

                ' Empty arguments and the one holding the executable name (matched
                ' case-insensitively on "INTEGRACAO.EXE") are skipped; the first remaining
                ' argument is split on commas into tokens.
                If D.Trim.Length > 0 And D.ToUpper.Trim.IndexOf("INTEGRACAO.EXE") = -1 Then

                    listaTemp = Split(D, ",")

                    If listaTemp.Count <= 0 Then
                        Exit For
                    End If


                    For Each C As String In listaTemp
                        ' A token of one digit, or of two digits, each from 1 to 9, becomes the
                        ' machine number. "3" and "12" qualify; "10" does not, because 0 is not in
                        ' the digit list. Because And binds tighter than Or, this reads as
                        ' (one-digit case) Or (two-digit case).
                        If C.Trim.Length = 1 And "123456789".IndexOf(C) >= 0 Or
                           C.Trim.Length = 2 And "123456789".IndexOf(Mid(C, 1, 1)) >= 0 And "123456789".IndexOf(Mid(C, 2, 1)) >= 0 Then
                            VMaquina = C
                        End If
                        ' Tokens "V1" to "V23" set Vmx and NumVmx to the number after V. The tests
                        ' run from V1 upward, and "V1".IndexOf("V12") is -1 because the token is
                        ' longer than "V1", so "V12" falls through to its own branch and gives
                        ' "12".
                        If (C.Trim.Length = 2 Or C.Trim.Length = 3) AndAlso C.StartsWith("V") Then
                            If "V1".IndexOf(C) >= 0 Or "V2".IndexOf(C) >= 0 Or "V3".IndexOf(C) >= 0 Or "V4".IndexOf(C) >= 0 Or
                               "V5".IndexOf(C) >= 0 Or "V6".IndexOf(C) >= 0 Or "V7".IndexOf(C) >= 0 Or "V8".IndexOf(C) >= 0 Or
                               "V9".IndexOf(C) >= 0 Or "V10".IndexOf(C) >= 0 Or "V11".IndexOf(C) >= 0 Or "V12".IndexOf(C) >= 0 Or
                               "V13".IndexOf(C) >= 0 Or "V14".IndexOf(C) >= 0 Or "V15".IndexOf(C) >= 0 Or "V16".IndexOf(C) >= 0 Or
                               "V17".IndexOf(C) >= 0 Or "V18".IndexOf(C) >= 0 Or "V19".IndexOf(C) >= 0 Or "V20".IndexOf(C) >= 0 Or
                               "V21".IndexOf(C) >= 0 Or "V22".IndexOf(C) >= 0 Or "V23".IndexOf(C) >= 0 Then

                                If "V1".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "1"
                                ElseIf "V2".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "2"
                                ElseIf "V3".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "3"
                                ElseIf "V4".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "4"
                                ElseIf "V5".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "5"
                                ElseIf "V6".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "6"
                                ElseIf "V7".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "7"
                                ElseIf "V8".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "8"
                                ElseIf "V9".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "9"
                                ElseIf "V10".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "10"
                                ElseIf "V11".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "11"
                                ElseIf "V12".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "12"
                                ElseIf "V13".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "13"
                                ElseIf "V14".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "14"
                                ElseIf "V15".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "15"
                                ElseIf "V16".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "16"
                                ElseIf "V17".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "17"
                                ElseIf "V18".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "18"
                                ElseIf "V19".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "19"
                                ElseIf "V20".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "20"
                                ElseIf "V21".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "21"
                                ElseIf "V22".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "22"
                                ElseIf "V23".IndexOf(C) >= 0 Then
                                    Vmx = True : NumVmx = "23"
                                End If
                            End If
                        End If

                        ' Once a V token has been seen, the label is refreshed for every later
                        ' token of the argument, with the same NumVmx.
                        If Vmx = True Then
                            LVmx.Visible = True
                            LVmx.Text = "Nº Loja Vmx »» " & NumVmx
                        End If

                        'Se gravou algus letra na pasta config como por exemplo NB entao nao se cadastrou na tabela equipamentos e nao tem numero de maquina
                        If TemLetraESomenteLetra(C.Trim.ToUpper) = True Then
                            LetrasDeDeliveryNaLinhaDoExecutavel = C.Trim.ToUpper
                        ElseIf TemUmNumeroDepoisLetras(C.Trim.ToUpper) = True Then
                            LetrasDeDeliveryNaLinhaDoExecutavel = RetornaSomenteLetra(C.Trim.ToUpper)
                        End If

                    Next

                    ' Only the first qualifying argument is parsed; any arguments after it are
                    ' ignored.
                    Exit For

                End If

            Next

        End If

        ' If another process with this executable's name is running, this instance shows a message
        ' and exits, giving one running instance per machine.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MsgBox("Aplicativo Já Está Sendo Executado Em Outro Processo. Este Aplicativo Será Fechado", MsgBoxStyle.Information)
            Me.Finalize()
            Application.Exit()
            Exit Sub
        End If

        Try
            'Pegar MAC/Endereço Fisico
            PegaServidorUdl()
            VMacAddress = EnderecoMac()

            DbCommand.Connection = New SqlConnection(ConexaoTaltatix)

            ' The machine number is looked up by MAC address. A number given on the command line
            ' takes priority, and "1" is the fallback when neither source gives one.
            DbCommand.CommandText = "Select Top 1 NroMaquina From Equipamento Where Mac=@Mac"
            DbCommand.Parameters.AddWithValue("@Mac", VMacAddress)
            DbCommand.Connection.Open()

            Using ReaderMaquina = DbCommand.ExecuteReader
                If ReaderMaquina.HasRows Then
                    ReaderMaquina.Read()
                    If VMaquina.Trim.Length = 0 Then
                        VMaquina = mCstr(ReaderMaquina("NroMaquina"))
                    End If
                End If
                ReaderMaquina.Close()
            End Using
            ' The parameter is removed because the same DbCommand object is reused for other
            ' statements later in this method.
            DbCommand.Parameters.Clear()

            If VMaquina.Trim.Length = 0 Then
                VMaquina = "1"
            End If

            Label8.Text = "Maquina » " & VMaquina

        Catch ex As Exception
            ' On any failure here the rest of the load is skipped, so no checkboxes are
            ' pre-selected and no company or printer data is loaded.
            MsgBox(ex.Message)
            Exit Sub
        Finally
            If DbCommand.Connection IsNot Nothing AndAlso DbCommand.Connection.State <> ConnectionState.Closed Then
                DbCommand.Connection.Close()
            End If
        End Try
        Try

            Dim TipoRede = ""
            Dim ApenasIPV4 = False
            Dim Macs As List(Of EnderecoIP) = Nothing
            ' RequisitarMacServidor is cleared only when macservidortaltatix accepts the result of
            ' GetMACAddressServidor; otherwise it keeps its earlier value.
            If macservidortaltatix(GetMACAddressServidor(TipoRede, ApenasIPV4, Macs)) Then
                RequisitarMacServidor = False
            End If


            AprovacaoAutomaticaIntegracao = False

            PegaServidorUdl()
            ' These two loaders run before the checkbox pre-selection below, which reads the
            ' credential globals.
            PegaPastasConfig()

            ' Each integration follows the same two steps. First its box is checked when its
            ' credential fields are filled. Then, if a letter list came from the command line and
            ' lacks that integration's letter, the box is unchecked and disabled. An empty letter
            ' list disables nothing. Example: letters "NB" keep Neemo and ByFood selectable, and
            ' disable iFood, which needs "H" or "I".
            If (VIFoodApiUserName.Length > 0 And VIFoodApiPassWord.Length > 0) Or
               (VClientIdIFoodMerchant.Trim.Length > 0 And VClientSecretIFoodMerchant.Trim.Length > 0 And
                (VIdLoja1IFoodMerchant.Trim.Length > 0 Or VIdLoja2IFoodMerchant.Trim.Length > 0)) Then
                CheckIFood.Checked = True
            End If
            ' iFood is the one integration allowed by either of two letters, "H" or "I".
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("H") = -1 And
               LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("I") = -1 Then
                CheckIFood.Checked = False : CheckIFood.Enabled = False
            End If

            If VCCMToken.Length > 0 Then
                CheckZENVAFEN.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("C") = -1 Then
                CheckZENVAFEN.Checked = False : CheckZENVAFEN.Enabled = False
            End If

            If VNeemoToken.Length > 0 Then
                CheckNeemo.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("N") = -1 Then
                CheckNeemo.Checked = False : CheckNeemo.Enabled = False
            End If

            If VEmailMelrelio.Length > 0 And VSenhaMelrelio.Length > 0 And VMelrelioNetwork.Length > 0 Then
                CheckMelrelio.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("A") = -1 Then
                CheckMelrelio.Checked = False : CheckMelrelio.Enabled = False
            End If

            If VEmailLoginWabiz.Length > 0 And VSenhaLoginWabiz.Length > 0 Then
                CheckWabiz.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("W") = -1 Then
                CheckWabiz.Checked = False : CheckWabiz.Enabled = False
            End If

            If VOiMenuToken.Length > 0 Then
                CheckOiMenu.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("E") = -1 Then
                CheckOiMenu.Checked = False : CheckOiMenu.Enabled = False
            End If

            If VClientIdDeliveryDireto.Length > 0 And VClientSecretDeliveryDireto.Length > 0 And VXDeliveryDiretoID.Length > 0 Then
                CheckDeliveryDireto.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("D") = -1 Then
                CheckDeliveryDireto.Checked = False : CheckDeliveryDireto.Enabled = False
            End If

            If VTokenValvonex.Length > 0 Then
                CheckValvonex.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("O") = -1 Then
                CheckValvonex.Checked = False : CheckValvonex.Enabled = False
            End If

            If Vclient_id_UberEats.Length > 0 And Vclient_secret_UberEats.Length > 0 And Vid_loja_UberEats.Length > 0 Then
                CheckUberEats.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("U") = -1 Then
                CheckUberEats.Checked = False : CheckUberEats.Enabled = False
            End If

            'UaiRango
            If VTokenUaiRango.Length > 0 And (VTokenEstabelecimentoUaiRango.Trim.Length > 0 Or VTokenEstabelecimento1UaiRango.Trim.Length > 0) Then
                CheckUaiRango.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("R") = -1 Then
                CheckUaiRango.Checked = False : CheckUaiRango.Enabled = False
            End If

            If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And
               VDeliveryMuchPassword.Length > 0 Then
                CheckDeliveryMuch.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("M") = -1 Then
                CheckDeliveryMuch.Checked = False : CheckDeliveryMuch.Enabled = False
            End If

            If VByFoodClienteId.Length > 0 And VByFoodClientSecret.Length > 0 And VByFoodUserName.Length > 0 And
               VByFoodPassword.Length > 0 Then
                CheckByFood.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("B") = -1 Then
                CheckByFood.Checked = False : CheckByFood.Enabled = False
            End If

            If VTokenPediZap.Length > 0 And VURLPediZap.Length > 0 Then
                CheckPediZap.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("Z") = -1 Then
                CheckPediZap.Checked = False : CheckPediZap.Enabled = False
            End If


            If VAnotaAiToken.Length > 0 Then
                CheckAnotaAi.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("T") = -1 Then
                CheckAnotaAi.Checked = False : CheckAnotaAi.Enabled = False
            End If

            If VRappiClienteId.Length > 0 And VRappiClientSecret.Length > 0 And VRappiAudience.Length > 0 Then
                CheckRappi.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("X") = -1 Then
                CheckRappi.Checked = False : CheckRappi.Enabled = False
            End If

            If VCINNDIChave.Trim.Length > 0 Then
                CheckELREBEX.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("Q") = -1 Then
                CheckELREBEX.Checked = False : CheckELREBEX.Enabled = False
            End If

            If VTokenPedZap.Trim.Length > 0 Then
                CheckPedZap.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("L") = -1 Then
                CheckPedZap.Checked = False : CheckPedZap.Enabled = False
            End If

            If VTokenFoodyDelivery.Trim.Length > 0 Then
                CheckFoodyDelivery.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("Y") = -1 Then
                CheckFoodyDelivery.Checked = False : CheckFoodyDelivery.Enabled = False
            End If

            If VUserNameAiqFome.Trim.Length > 0 And VPassWordAiqFome.Trim.Length > 0 Then
                CheckAiqFome.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("F") = -1 Then
                CheckAiqFome.Checked = False : CheckAiqFome.Enabled = False
            End If

            If VPedeAgoraUserName.Trim.Length > 0 And VPedeAgoraPassWord.Trim.Length > 0 Then
                CheckPedeAgora.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("G") = -1 Then
                CheckPedeAgora.Checked = False : CheckPedeAgora.Enabled = False
            End If

            If VGloriaFoodAuthorization.Trim.Length > 0 Then
                CheckGloriaFood.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("K") = -1 Then
                CheckGloriaFood.Checked = False : CheckGloriaFood.Enabled = False
            End If

            If Vclient_idMeuCardapio.Trim.Length > 0 And Vclient_secretMeuCardapio.Trim.Length > 0 Then
                CheckMeuCardapio.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("J") = -1 Then
                CheckMeuCardapio.Checked = False : CheckMeuCardapio.Enabled = False
            End If

            If VClient_Id_Americanas.Trim.Length > 0 And VClient_Secret_Americanas.Trim.Length > 0 And VStore_Id1_Americanas.Trim.Length > 0 Then
                CheckAmericanas.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("S") = -1 Then
                CheckAmericanas.Checked = False : CheckAmericanas.Enabled = False
            End If

            If VClientIdGoomer.Trim.Length > 0 And VClientSecretGoomer.Trim.Length > 0 And VStoreIdGoomer.Trim.Length > 0 Then
                CheckGoomer.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("V") = -1 Then
                CheckGoomer.Checked = False : CheckGoomer.Enabled = False
            End If

            If VClientTokenJimiRobo.Trim.Length > 0 Then
                CheckJimiRobo.Checked = True
            End If
            ' JimiRobo and CardapioWeb are matched by the characters "0" and "1" rather than by a
            ' letter.
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("0") = -1 Then
                CheckJimiRobo.Checked = False : CheckJimiRobo.Enabled = False
            End If

            If VTokenCardapioWeb.Trim.Length > 0 Then
                CheckCardapioWeb.Checked = True
            End If
            If LetrasDeDeliveryNaLinhaDoExecutavel.Length > 0 And LetrasDeDeliveryNaLinhaDoExecutavel.IndexOf("1") = -1 Then
                CheckCardapioWeb.Checked = False : CheckCardapioWeb.Enabled = False
            End If

            '-------------------

            DbCommand.Connection = New SqlConnection(ConexaoTaltatix)
            DbCommand.Connection.Open()

            ' Only when VMelrelio is set, customers with no Melrelio id but a positive iFood id
            ' get the iFood id copied into IdClienteMelrelio. Rows that already have a Melrelio id
            ' are left unchanged.
            If VMelrelio.Length > 0 Then
                DbCommand.CommandText = "Update Clientes Set IdClienteMelrelio=IdClienteIFood Where IsNull(IdClienteMelrelio,'')='' And IsNull(IdClienteIFood,0)>0"
                DbCommand.ExecuteNonQuery()
            End If

            '-------------------
            DbCommand.CommandText = "Select * From Config"
            '-------------------

            Using Boneco3 As SqlDataReader = DbCommand.ExecuteReader
                If Boneco3.HasRows Then
                    Boneco3.Read()

                    ' Only the first Config row is read. Its saved printer path fills ComboBox1,
                    ' which ComboBox1_LostFocus writes back.
                    DataConfig = mCdate(Boneco3("CData"))

                    ComboBox1.Text = mCstr(Boneco3("IFoodCaminhoImpressora"))

                    '---------------------
                    If mCint(Boneco3.Item("CodLoja"), 0) >= 2280 Then
                        ' For CodLoja 2280 and above, a "0" at position 17 of SQLSERVER means no
                        ' integrations are enabled. Mid is 1-based like SQL Substring, so this is
                        ' the same character the login limit check reads.
                        If Mid(mCstr(Boneco3.Item("SQLSERVER")), 17, 1) = "0" Then
                            MsgBox("Não Existem Integrações Habilitadas Para Esta Loja", MsgBoxStyle.Critical)
                            Me.Finalize()
                            Application.Exit()
                        End If
                    End If

                End If

                Boneco3.Close()
            End Using

            DbCommand.CommandText = "Select Top 1 CGC,NOME,ENDER,CIDADE,FONE,ESTADO From Empresa"
            DbCommand.Connection.Close()
            DbCommand.Connection = New SqlConnection(ConexaoTaltatix)
            DbCommand.Connection.Open()

            Using Boneco2 As SqlDataReader = DbCommand.ExecuteReader
                If Boneco2.HasRows Then
                    Boneco2.Read()

                    ' These company globals are filled here; CNPJ is later shown and checked in
                    ' CheckBox1_CheckedChanged.
                    CNPJ = mCstr(Boneco2("CGC"))
                    NOMEEMPRESA = mCstr(Boneco2("NOME"))
                    ENDERECOEMPRESA = mCstr(Boneco2("ENDER"))
                    CIDADEEMPRESA = mCstr(Boneco2("CIDADE"))
                    TELEFONEEMPRESA = mCstr(Boneco2("FONE"))
                    UFEMPRESA = mCstr(Boneco2("ESTADO"))
                End If
                Boneco2.Close()
            End Using

            ' Only printers with Status 'A' are listed, each as "Numero - Nome". Button1_Click
            ' splits that text on " - " to recover the number, so both places must use the same
            ' separator.
            DbCommand.CommandText = "Select Numero, Nome, Pediaki From Impresso Where Status='A'"

            Using ReaderImpressoras As SqlDataReader = DbCommand.ExecuteReader
                Do While ReaderImpressoras.Read
                    ComboBox2.Items.Add(mCstr(ReaderImpressoras("Numero")) & " - " & mCstr(ReaderImpressoras("Nome")))
                Loop
            End Using

        Catch ex As SqlException
            MsgBox(ex.Message)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        Finally
            ' Also closes the connection after the early Exit Sub in either catch block.
            If DbCommand.Connection.State <> ConnectionState.Closed Then
                DbCommand.Connection.Close()
            End If
        End Try

    End Sub

    Private Sub ComboBox1_LostFocus(sender As Object, e As EventArgs) Handles ComboBox1.LostFocus
        ' An empty path is never saved; the stored value stays unchanged.
        If ComboBox1.Text.Length > 0 Then
            Dim Cmd As New SqlCommand
            Try

                Cmd.Connection = New SqlConnection(ConexaoTaltatix)
                Cmd.Connection.Open()

                ' The statement has no WHERE clause, so every Config row gets the path, and
                ' FrmLogin_Load reads it back from the first row.
                Cmd.CommandText = "Update Config Set IFoodCaminhoImpressora=@Caminho"
                Cmd.Parameters.AddWithValue("@Caminho", ComboBox1.Text)
                Cmd.ExecuteNonQuery()

            Catch ex As Exception
                ' The exception is rethrown with its message only, out of a focus event handler.
                Throw New Exception(ex.Message)
            Finally
                Cmd.Connection.Close()
            End Try
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            ' XFrmSenha is cleared before the dialog opens so that a value left from an earlier
            ' prompt cannot pass the check. FrmSenha is shown modally and is expected to set it.
            XFrmSenha = ""
            Dim FormSenha As New FrmSenha
            FormSenha.CNPJ.Text = CNPJ
            FormSenha.CNPJ.Visible = True
            FormSenha.Text = "Senha Super Restrita"
            FormSenha.ShowDialog()
            ' The typed password must equal the value RetornaSenhaSuperRestrita derives from the
            ' company CNPJ. On a mismatch the box is unchecked, which fires this handler again
            ' with Checked False, and that pass does nothing.
            If XFrmSenha <> RetornaSenhaSuperRestrita(CNPJ) Then
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                CheckBox1.Checked = False
                Exit Sub

            Else
                ' On success all 26 integration boxes are cleared, so the login would send a
                ' FonteDeIntegracao of 26 spaces with a count of 0. Unchecking CheckBox1 later
                ' does not restore them.
                CheckIFood.Checked = False : CheckMelrelio.Checked = False : CheckByFood.Checked = False : CheckZENVAFEN.Checked = False
                CheckDeliveryDireto.Checked = False : CheckDeliveryMuch.Checked = False : CheckNeemo.Checked = False : CheckOiMenu.Checked = False
                CheckValvonex.Checked = False : CheckUaiRango.Checked = False : CheckUberEats.Checked = False : CheckWabiz.Checked = False
                CheckPediZap.Checked = False : CheckAnotaAi.Checked = False : CheckRappi.Checked = False : CheckELREBEX.Checked = False
                CheckPedZap.Checked = False : CheckFoodyDelivery.Checked = False : CheckAiqFome.Checked = False : CheckPedeAgora.Checked = False
                CheckGloriaFood.Checked = False : CheckMeuCardapio.Checked = False
                CheckAmericanas.Checked = False : CheckGoomer.Checked = False : CheckJimiRobo.Checked = False : CheckCardapioWeb.Checked = False
            End If
        End If
    End Sub

    Private Sub TxLogin_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxLogin.KeyPress
        ' Only digits, Backspace and Enter are let through; any other key is replaced with
        ' ChrW(0), which suppresses it. This keeps TxLogin numeric for the code lookup in
        ' Button1_Click.
        If InStr("0123456789", e.KeyChar) = 0 And e.KeyChar <> vbBack And e.KeyChar <> vbCr Then
            e.KeyChar = ChrW(0)
        End If
        ' Enter moves focus to the password box rather than submitting the login.
        If e.KeyChar = vbCr Then TxSenha.Focus()
    End Sub

End Class
