Imports System.Windows.Forms.ListView
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports JWT
Imports MySql.Data.MySqlClient

Partial Module Module1

    ''' <summary>
    ''' Maps a payment code to its display text. Codes match as exact strings. Any code not listed,
    ''' including an empty one, falls to Case Else and reads "Dinheiro", the same as DIN. Several
    ''' codes share one text (GPY_MC and GPY_MXMC, GPY_VIS and GPY_MXVIS), so a description cannot
    ''' be mapped back to a single code.
    ''' </summary>
    Function RetornaDescricaoFormaPgto(condicaoPgto) As Object

        Select Case condicaoPgto
            Case "CHE"
                Return "Cheque"
            Case "RAM"
                Return "American Express Credito (Maquina)"
            Case "DNREST"
                Return "Dinners Credito (Maquina)"
            Case "REC"
                Return "Elo Credito (Maquina)"
            Case "RHIP"
                Return "HiperCard Credito (Maquina)"
            Case "RDREST"
                Return "MasterCard Credito (Maquina)"
            Case "VSREST"
                Return "Visa Credito (Maquina)"
            Case "RED"
                Return "Elo Debito (Maquina)"
            Case "MEREST"
                Return "MasterCard Debito (Maquina)"
            Case "VIREST"
                Return "Visa Debito (Maquina)"
            Case "DIN"
                Return "Dinheiro"
            Case "VVREST"
                Return "Aelo Refeiçao/Visa Vale"
            Case "RSODEX"
                Return "Sodexo Vale"
            Case "TRE"
                Return "Ticket Restaurante"
            Case "VALECA"
                Return "Vale Card"
            Case "VR_SMA"
                Return "VR Smart"
            Case "AM"
                Return "Amex OnLine"
            Case "DNR"
                Return "Dinners OnLine"
            Case "ELO"
                Return "Elo OnLine"
            Case "MC"
                Return "MasterCard OnLine"
            Case "VIS"
                Return "Visa OnLine"
            Case "IFOOD_ONLINE"
                Return "IFood Online"
            Case "APL_MC"
                Return "Apple Pay Master"
            Case "APL_VIS"
                Return "Apple Pay Visa"
            Case "BANRC"
                Return "CRÉDITO -BANRICOMPRAS(MÁQUINA)"
            Case "BANRD"
                Return "DÉBITO - BANRICOMPRAS(MÁQUINA)"
            Case "BENVVR"
                Return "BEN VISA REFEIÇÃO"
            Case "BON"
                Return "DESCONTO"
            Case "CARNET"
                Return "CARNET"
            Case "CHF"
                Return "CHEF CARD"
            Case "CPRCAR"
                Return "VALE - COOPER CARD (CARTÃO)"
            Case "CRE"
                Return "CREDITO OFFLINE"
            Case "ELOD"
                Return "ELO DÉBITO"
            Case "GER_CC"
                Return "GER_CC CRÉDITO (MÁQUINA)"
            Case "GER_CT"
                Return "TERMINAL BANCARIA"
            Case "GER_DC"
                Return "DÉBITO(MÁQUINA)"
            Case "GOODC"
                Return "CRÉDITO - GOODCARD(MÁQUINA)"
            Case "GPY_ELO"
                Return "Google Pay Elo"
            Case "GPY_MC"
                Return "Google Pay Master"
            Case "GPY_MXMC"
                Return "Google Pay Master"
            Case "GPY_MXVIS"
                Return "Google Pay Visa"
            Case "GPY_VIS"
                Return "Google Pay Visa"
            Case "GRNCAR"
                Return "VALE - GREEN CARD (CARTÃO)"
            Case "GRNCPL"
                Return "VALE - GREEN CARD (PAPEL)"
            Case "HIPER"
                Return "HIPERCARD ONLINE"
            Case "IFE"
                Return "IFood CORP"
            Case "LPCLUB"
                Return "LOOP CLUB"
            Case "MCMA"
                Return "MASTERCARD MAESTRO"
            Case "MOVPAY_AM"
                Return "Movile Pay Amex"
            Case "MOVPAY_DNR"
                Return "Movile Pay Diners"
            Case "MOVPAY_ELO"
                Return "Movile Pay Elo"
            Case "MOVPAY_HIPER"
                Return "Movile Pay Hipercard"
            Case "MOVPAY_MC"
                Return "Movile Pay Master"
            Case "MOVPAY_VIS"
                Return "Movile Pay Visa"
            Case "MPAY"
                Return "Movile Pay"
            Case "MXAM"
                Return "American Express"
            Case "MXMC"
                Return "MASTERCARD"
            Case "MXVIS"
                Return "VISA"
            Case "NUGO"
                Return "CRÉDITO - NUGO(MÁQUINA)"
            Case "NUTCRD"
                Return "NUTRICARD REFEICÃO E ALIMENTAÇÃO"
            Case "PAY"
                Return "Paypal"
            Case "PSE"
                Return "PSE"
            Case "QRC"
                Return "QR Code"
            Case "RSELE"
                Return "VALE - REFEISUL(CARTÃO)"
            Case "TOD"
                Return "TODITO CASH"
            Case "TVER"
                Return "VALE - VEROCARD(CARTÃO)"
            Case "VA_OFF"
                Return "VA Offline"
            Case "VERDEC"
                Return "CRÉDITO - VERDECARD(MÁQUINA)"
            Case "VISAVR"
                Return "VISA REFEIÇÃO"
            Case "VISE"
                Return "VISA ELECTRON"
            Case Else
                Return "Dinheiro"
        End Select

    End Function

    ''' <summary>
    ''' Finds the fraction by looking for a comma in the converted text. Under a culture whose
    ''' decimal separator is a dot, no comma is found, so the value always takes the last branch and
    ''' gets Decimais places.
    ''' </summary>
    Function FormataValor(ValorFmt As Double, Decimais As Integer, Optional ByVal AjustaTamanhoComEspacos As Integer = 9, Optional ByVal tipo As String = " ", Optional ByVal RetiraZerosADireitaSeTemVirgula As Boolean = False) As String

        Dim Mvalor As String = mCdec(ValorFmt)
        Dim PosicaoVirgula As Integer = InStr(Mvalor, ",")
        Dim Tamanho As Integer
        Dim Resultado As String

        If PosicaoVirgula > 0 Then
            ' Val reads only the digits after the comma, so "12,5" gives 5 and takes this branch.
            ' FormatNumber(12.5, 2) then yields "12,50" under a comma-decimal culture.
            If Val(Mid(Mvalor, PosicaoVirgula + 1)) > 0 Then
                Resultado = FormatNumber(mCdec((Mvalor)), Decimais)
            Else
                ' The fraction reads as zero here. With tipo "V" and Decimais above zero the
                ' places are kept (for example "12,00"); any other tipo drops them (for example
                ' "12").
                If Decimais > 0 And tipo = "V" Then
                    Resultado = FormatNumber((Mvalor), Decimais)
                Else
                    Resultado = FormatNumber((Mvalor), 0)
                End If
            End If
        Else
            Resultado = FormatNumber((Mvalor), Decimais)
        End If

        ' Only when the result contains a comma, trailing zeros and then a bare comma are trimmed:
        ' "12,50" becomes "12,5" and "12,00" becomes "12".
        If RetiraZerosADireitaSeTemVirgula And (InStr(1, Resultado, ",") > 0) Then
            Do While Strings.Right(Resultado, 1) = "0"
                Resultado = Mid(Resultado, 1, Len(Resultado) - 1)
            Loop
            If Strings.Right(Resultado, 1) = "," Then Resultado = Mid(Resultado, 1, Len(Resultado) - 1)
        End If

        Tamanho = Len(Resultado)
        ' Pads only when a positive width exceeds the text's length. A longer result is returned
        ' as it is, never cut, and a width of zero or less turns padding off.
        If AjustaTamanhoComEspacos > 0 And AjustaTamanhoComEspacos > Tamanho Then
            Resultado = ColocaEspaco(Resultado, AjustaTamanhoComEspacos)
        End If

        Return Resultado

    End Function

    ''' <summary>
    ''' Builds a four-character code from the first eight digits of the CNPJ, the current day and
    ''' month, and the weekday. The code therefore changes from day to day, and the same CNPJ gives
    ''' the same code to anyone who computes it on the same day. Each character uses a different mix
    ''' of digits and its own step sizes.
    ''' </summary>
    Function RetornaSenhaSuperRestrita(CNPJ) As String
        Dim scpf As String
        Dim s1 As String
        Dim s2 As String
        Dim s3 As String
        Dim s4 As String
        Dim inteiro As Integer
        scpf = Mid(RetornaSomenteNumero(CNPJ), 1, 8)
        ' Positions 1-2 of the short date are the day and 4-5 the month only under a dd/MM/yyyy
        ' format; under another regional format these slices take other characters. Weekday(Now)
        ' adds 1 to 7, with Sunday as 1 by default.
        inteiro = Val(mCint(Mid(scpf, 1, 1), 0)) + Val(mCint(Mid(scpf, 3, 1), 0)) + Val(mCint(Mid(scpf, 5, 1), 0)) + Val(mCint(Mid(scpf, 7, 1), 0)) + Val(Mid(Now.ToShortDateString, 1, 2)) + Weekday(Now)
        ' Steps the sum into 48-53, the character codes of "0" to "5". An upward step of 5 or a
        ' downward step of 3 cannot jump this six-wide range. Example: digits summing to 16, a day
        ' of 10 and Weekday 4 give 30; adding 5 yields 35, 40, 45 and then 50, so s1 is "2".
        Do
            If inteiro >= 48 And inteiro <= 53 Then Exit Do
            If inteiro < 48 Then
                inteiro = inteiro + 5
            ElseIf inteiro > 53 Then
                inteiro = inteiro - 3
            End If
        Loop
        s1 = Chr(inteiro)
        inteiro = Val(mCint(Mid(scpf, 2, 1), 0)) + Val(mCint(Mid(scpf, 4, 1), 0)) + Val(mCint(Mid(scpf, 6, 1), 0)) + Val(mCint(Mid(scpf, 8, 1), 0)) + Val(Mid(Now.ToShortDateString, 4, 2)) + Weekday(Now)
        Do
            If inteiro >= 48 And inteiro <= 53 Then Exit Do
            If inteiro < 48 Then
                inteiro = inteiro + 4
            ElseIf inteiro > 53 Then
                inteiro = inteiro - 2
            End If
        Loop
        s2 = Chr(inteiro)
        inteiro = Val(mCint(Mid(scpf, 3, 1), 0)) + Val(mCint(Mid(scpf, 4, 1), 0)) + Val(mCint(Mid(scpf, 5, 1), 0)) + Val(mCint(Mid(scpf, 6, 1), 0)) + Val(Mid(Now.ToShortDateString, 1, 2)) + Weekday(Now)
        ' Here the upward step of 7 can overshoot the range: 47 becomes 54, which the downward
        ' step of 5 brings back to 49, so the loop still ends inside the range.
        Do
            If inteiro >= 48 And inteiro <= 53 Then Exit Do
            If inteiro < 48 Then
                inteiro = inteiro + 7
            ElseIf inteiro > 53 Then
                inteiro = inteiro - 5
            End If
        Loop
        s3 = Chr(inteiro)
        inteiro = Val(mCint(Mid(scpf, 1, 1), 0)) + Val(mCint(Mid(scpf, 2, 1), 0)) + Val(mCint(Mid(scpf, 7, 1), 0)) + Val(mCint(Mid(scpf, 8, 1), 0)) + Val(Mid(Now.ToShortDateString, 4, 2)) + Weekday(Now)
        Do
            If inteiro >= 48 And inteiro <= 53 Then Exit Do
            If inteiro < 48 Then
                inteiro = inteiro + 6
            ElseIf inteiro > 53 Then
                inteiro = inteiro - 4
            End If
        Loop
        s4 = Chr(inteiro)
        Return s1 & s2 & s3 & s4
    End Function

    ''' <summary>
    ''' Checks whether the first operator row with this password grants any requested permission.
    ''' FinalizarApp needs "X" at position 26 of Util, AutorizarVendaFiado needs "X" at position 17
    ''' of Util, and the transfer flag needs "X" first in Acesso plus PermissaoLctoMesa equal to
    ''' "S". The flags are ORed, and with no flag set the result is False.
    ''' </summary>
    Function ValidaSenhaOperador(Senha As String, Optional FinalizarApp As Boolean = False, Optional AutorizarVendaFiado As Boolean = False, Optional AutorizarTransfereEntregaParaMesa As Boolean = False) As Boolean

        Dim Comm As New SqlClient.SqlCommand

        Try

            Comm.CommandText = "Select Util,Acesso,PermissaoLctoMesa From Vendas Where Senha=@Senha"
            ' A Nothing password is sent as an empty string, so it can match only rows whose Senha
            ' is blank.
            Comm.Parameters.Add("@Senha", SqlDbType.Char).Value = If(Senha, "")

            Comm.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()

            Using DataReader As SqlDataReader = Comm.ExecuteReader()

                If DataReader.HasRows Then
                    DataReader.Read()
                    If FinalizarApp Then
                        If Mid(mCstr(DataReader("Util")), 26, 1) = "X" Then
                            Return True
                        End If
                    End If
                    If AutorizarVendaFiado Then
                        If Mid(mCstr(DataReader("Util")), 17, 1) = "X" Then
                            Return True
                        End If
                    End If
                    If AutorizarTransfereEntregaParaMesa Then
                        If Mid(mCstr(DataReader("Acesso")), 1, 1) = "X" And mCstr(DataReader("PermissaoLctoMesa")) = "S" Then
                            Return True
                        End If
                    End If
                End If

            End Using

            Return False

        Catch ex As Exception
            ' The rethrow keeps only the message; callers lose the original exception type, such
            ' as SqlException, and its stack trace.
            Throw New Exception(ex.Message)
        Finally
            Comm.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns True when some non-cancelled Moventra row for this delivery number has WinVideo 'S'.
    ''' An unknown number, or one with no such row, gives False.
    ''' </summary>
    Function VerificaSeIniciouProducao(ByVal NumeroEntrega As Long) As Boolean

        Dim Comm As New SqlClient.SqlCommand
        Dim AchouOK As Boolean = False

        Try

            Comm.CommandText = "Select Top 1 WinVideo From Moventra Where Numero=@Numero And IsNull(WinVideo,'')='S' And IsNull(Cancela,'')<>'C'"
            Comm.Parameters.Add("@Numero", SqlDbType.Int).Value = NumeroEntrega
            Comm.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()

            Using DataReader As SqlDataReader = Comm.ExecuteReader()

                If DataReader.HasRows Then
                    DataReader.Read()
                    If DataReader(0) = "S" Then
                        AchouOK = True
                    End If
                End If

            End Using

            Return AchouOK

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comm.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Reads a MAC address through a late-bound WMI query on the local machine, which needs Option
    ''' Strict Off, looking only at IP-enabled adapters. It returns the first non-blank MacAddress
    ''' in WMI's order. With no adapter it returns Nothing; if every value is blank, the last one
    ''' read is returned.
    ''' </summary>
    Function EnderecoMac() As String
        Dim objWMIService As Object = GetObject("winmgmts:" & _
                           "!\\" & "." & "\root\cimv2")
        Dim colItems As Object = objWMIService.ExecQuery _
                 ("Select * from Win32_NetworkAdapterConfiguration Where IPEnabled = True")
        Dim objItem As Object
        Dim s As String
        For Each objItem In colItems
            s = objItem.MacAddress
            If Len(Trim(s)) > 0 Then
                Exit For
            End If
        Next
        Return s
    End Function

    ''' <summary>
    ''' Blanks CamGravXML in every Config row. Returns True when at least one row changed and False
    ''' when the table is empty.
    ''' </summary>
    Function BloquearTodasAplicacoes() As Boolean

        Dim Comm As New SqlClient.SqlCommand

        Try

            Comm.CommandText = "Update Config Set CamGravXML=''"

            Comm.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()

            If Comm.ExecuteNonQuery > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comm.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the first operator row with this password has "X" at position 6 of
    ''' Acesso and also "X" at position 57 or 58 of Taltatix.
    ''' </summary>
    Function RetornaSenhaCancelamentoEntrega(Senha) As Boolean

        Dim Comm As New SqlClient.SqlCommand
        Dim Retorno As Boolean = False

        Try

            Comm.CommandText = "Select Acesso,Taltatix From Vendas Where Senha=@Senha"
            Comm.Parameters.Add("@Senha", SqlDbType.Char).Value = Senha
            Comm.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()

            Using DataReader As SqlDataReader = Comm.ExecuteReader()

                If DataReader.HasRows Then
                    DataReader.Read()
                    ' Columns are read by index, so the select list must keep Acesso first and
                    ' Taltatix second.
                    If Mid(mCstr(DataReader(0)), 6, 1) = "X" And (Mid(mCstr(DataReader(1)), 57, 1) = "X" Or Mid(mCstr(DataReader(1)), 58, 1) = "X") Then
                        Retorno = True
                    End If
                End If

            End Using

            Return Retorno

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comm.Connection.Close()
        End Try

    End Function

End Module
