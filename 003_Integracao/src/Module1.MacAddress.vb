Imports System.Net
Imports System.IO
Imports System.Data.SqlClient
Imports System.Management
Partial Module Module1
    ''' <summary>
    ''' One network adapter as collected by GetMACAddressServidor; NomeMaquina receives the adapter
    ''' Description, not the host name.
    ''' </summary>
    Public Class EnderecoIP
        Public Property NomeMaquina As String
        Public Property IP As String
        Public Property MacAddress As String
    End Class
    ''' <summary>
    ''' One hardware identity row; retornainfo fills CPU and MAC through
    ''' RetornaSomenteNumeroLetraHexadecimal and HD through RetornaSomenteNumeroLetra.
    ''' </summary>
    Public Class ControleMacAddress
        Public Property CPU As String
        Public Property MAC As String
        Public Property HD As String
    End Class
    ''' <summary>
    ''' Keys the store by its code plus the first non-blank CPU in the list; a blocked row raises
    ''' LojaDuplicada, any other row is stamped, and a missing row is inserted. The return value
    ''' stays False on every path, so callers learn the outcome only through LojaDuplicada or an
    ''' exception.
    ''' </summary>
    Public Function InsereAtualizaLojaSmallOffice(Codloja As Integer, MacServidor As List(Of ControleMacAddress), ByRef LojaDuplicada As Boolean)
        Dim CmdSql As New SqlCommand
        Dim retorno As Boolean = False

        ' Reset first so a Nothing or empty list, or one with no usable CPU, reports not
        ' duplicated.
        LojaDuplicada = False
        Dim CPU As String = ""

        Try
            If Not MacServidor Is Nothing Then
                If MacServidor.Count > 0 Then
                    For Each I As ControleMacAddress In MacServidor
                        ' Only the CPU field is used; MAC and HD in the list play no part in the
                        ' lookup.
                        If I.CPU.Trim.Length > 0 Then
                            CPU = I.CPU
                            Exit For
                        End If
                    Next

                    If CPU.Length > 0 Then
                        CmdSql.CommandText = "Select * From ControleAcesso Where Codloja=@Codloja And CPU=@CPU"
                        CmdSql.Parameters.Clear()
                        CmdSql.Parameters.Add("@Codloja", SqlDbType.Int).Value = Codloja
                        ' The CPU is cleaned with RetornaSomenteNumeroLetra in every
                        ' ControleAcesso query, so lookup, update and insert all match on the same
                        ' form.
                        CmdSql.Parameters.Add("@CPU", SqlDbType.VarChar).Value = RetornaSomenteNumeroLetra(CPU)
                        CmdSql.Connection = New SqlConnection(ConexaoSmallOffice)
                        CmdSql.Connection.Open()
                        Using DtrSql As SqlDataReader = CmdSql.ExecuteReader
                            If DtrSql.HasRows Then
                                DtrSql.Read()
                                Dim Bloqueado As String = mCstr(DtrSql("Bloqueado"))
                                ' The reader is closed before the same command runs its next
                                ' statement on this connection, because an open reader keeps the
                                ' connection busy.
                                DtrSql.Close()

                                If Bloqueado = "S" Then
                                    ' Besides flagging the duplicate, this stops the main form's
                                    ' timer, which halts whatever that timer drives.
                                    Form1.Timer1.Enabled = False
                                    LojaDuplicada = True
                                Else
                                    ' The parameter is renamed @CPU1 after Clear, so the reused
                                    ' command carries only this statement's parameters.
                                    CmdSql.CommandText = "Update ControleAcesso Set UltimaAtualizacao=GetDate(),Integracao='S' Where Codloja=@Codloja And CPU=@CPU1"
                                    CmdSql.Parameters.Clear()
                                    CmdSql.Parameters.Add("@Codloja", SqlDbType.Int).Value = Codloja
                                    CmdSql.Parameters.Add("@CPU1", SqlDbType.VarChar).Value = RetornaSomenteNumeroLetra(CPU)
                                    CmdSql.ExecuteNonQuery()
                                End If
                            Else
                                DtrSql.Close()
                                ' The CNPJ, name, address, phone and city come from module-level
                                ' values, which must be loaded before this runs or the row gets
                                ' whatever they currently hold.
                                CmdSql.CommandText = "Insert into ControleAcesso(codloja,cnpj,CPU,UltimaAtualizacao,NomeEmpresa,EnderEmpresa,TelefoneEmpresa,CidadeEmpresa,Integracao) Values (@codloja,@cnpj,@CPU,GetDate(),@NomeEmpresa,@EnderEmpresa,@TelefoneEmpresa,@CidadeEmpresa,@Integracao)"
                                CmdSql.Parameters.Clear()
                                CmdSql.Parameters.Add("@Codloja", SqlDbType.Int).Value = Codloja
                                CmdSql.Parameters.Add("@CPU", SqlDbType.VarChar).Value = RetornaSomenteNumeroLetra(CPU)
                                CmdSql.Parameters.Add("@CNPJ", SqlDbType.VarChar).Value = RetornaSomenteNumero(CNPJ)
                                CmdSql.Parameters.Add("@NomeEmpresa", SqlDbType.VarChar).Value = NOMEEMPRESA
                                CmdSql.Parameters.Add("@EnderEmpresa", SqlDbType.VarChar).Value = ENDERECOEMPRESA
                                CmdSql.Parameters.Add("@TelefoneEmpresa", SqlDbType.VarChar).Value = TELEFONEEMPRESA
                                CmdSql.Parameters.Add("@CidadeEmpresa", SqlDbType.VarChar).Value = CIDADEEMPRESA
                                CmdSql.Parameters.Add("@Integracao", SqlDbType.Char).Value = "S"
                                CmdSql.ExecuteNonQuery()
                            End If
                        End Using
                        CmdSql.Connection.Close()

                        ' A fresh command is needed for the second database; after this point the
                        ' Finally block closes the ConexaoTaltatix connection, while the
                        ' SmallOffice one was closed just above.
                        CmdSql = New SqlCommand
                        CmdSql.Connection = New SqlConnection(ConexaoTaltatix)
                        CmdSql.Connection.Open()
                        CmdSql.CommandText = "Update Config Set CPU=@CPU"
                        CmdSql.Parameters.Clear()
                        ' Unlike ControleAcesso, Config receives the CPU exactly as found, without
                        ' RetornaSomenteNumeroLetra.
                        CmdSql.Parameters.Add("@CPU", SqlDbType.VarChar).Value = CPU
                        CmdSql.ExecuteNonQuery()
                    End If

                End If
            End If
            Return retorno
        Catch ex As Exception
            ' Wrapping in a new Exception keeps only the message, so the caller loses the original
            ' exception type and stack.
            Throw New Exception(ex.Message)
        Finally
            ' On an error before the second command exists this closes the SmallOffice connection;
            ' otherwise it closes the ConexaoTaltatix one.
            If CmdSql.Connection IsNot Nothing Then CmdSql.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns the CPU from the first Config row, or "" when the table is empty. Any error is
    ''' passed on to the caller.
    ''' </summary>
    Public Function CarregaCPU()
        Dim CmdSql As New SqlCommand

        Dim cpu As String = ""

        Try
            CmdSql.Connection = New SqlConnection(ConexaoTaltatix)
            CmdSql.Connection.Open()
            CmdSql.CommandText = "Select CPU From Config"
            Using DtrSql As SqlDataReader = CmdSql.ExecuteReader
                If DtrSql.HasRows Then
                    DtrSql.Read()
                    cpu = mCstr(DtrSql("CPU"))
                End If
            End Using
            Return cpu
        Catch ex As Exception
            ' A bare Throw passes on the original exception with its stack, unlike the other
            ' functions here, which rewrap only the message.
            Throw
        Finally
            CmdSql.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Resolves the SQL server's host and returns a MAC address for it: from WMI when the server is
    ''' this machine, otherwise from the arp table. With RetornaMac it also appends every IP-enabled
    ''' local adapter to XListaEnderecoIP. On any error it shows a message box and returns Nothing.
    ''' </summary>
    Public Function GetMACAddressServidor(Optional ByVal u As String = "", Optional ByVal RetornaMac As Boolean = False, Optional ByRef XListaEnderecoIP As List(Of EnderecoIP) = Nothing) As String
        Try
            Dim RetornoMacAddress = ""
            Dim Macs As String()
            Dim Server As Process = New Process
            Dim ServerStartInfo As ProcessStartInfo = New ProcessStartInfo
            Dim NomeMaquina As String = Dns.GetHostName()
            Dim Servidor As String
            Dim EnderecoMac As String = ""
            Dim ServerStreamReader As StreamReader
            Dim ServerStreamWriter As StreamWriter
            ' Without TALTATIX.UDL, Servidor stays unset. The Trim further down then throws, and
            ' the error ends in the message box.
            If System.IO.File.Exists(Directory.GetCurrentDirectory & "\TALTATIX.UDL") Then
                If u.Length > 0 Then
                    Servidor = u
                Else
                    Servidor = PegaServidorUdl()
                End If

                ' Strips the port, then the instance name; "SRV01\SQLEXPRESS,1433" becomes
                ' "SRV01\SQLEXPRESS" and then "SRV01".
                If Servidor.Trim.Contains(",") Then
                    Servidor = Servidor.Trim.Substring(0, Servidor.IndexOf(","))
                End If
                If Servidor.Trim.Contains("\") Then
                    Servidor = Servidor.Trim.Substring(0, Servidor.IndexOf("\"))
                End If
            End If


            If RetornaMac Then
                With New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
                    For Each XInfo As ManagementBaseObject In .GetInstances
                        If XInfo.Item("IPenabled") = True Then
                            Dim XEndereco As New EnderecoIP
                            ' Only the first entry of the adapter's IPAddress array is kept.
                            XEndereco.IP = CType(XInfo.Item("IPAddress"), String())(0)
                            XEndereco.NomeMaquina = XInfo.Item("Description")
                            XEndereco.MacAddress = XInfo.Item("MacAddress")
                            XListaEnderecoIP.Add(XEndereco)
                        End If
                    Next
                End With
            End If

            ' "(local)" or a name equal to Dns.GetHostName, ignoring case, means the server is
            ' this machine, so no arp lookup is needed.
            If Servidor.Trim.ToLower.Equals("(local)") Or Servidor.Trim.ToLower = NomeMaquina.Trim.ToLower Then
                With New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
                    For Each XInfo As ManagementBaseObject In .GetInstances
                        ' Adapters whose description contains "Virtual" are skipped; the first
                        ' remaining IP-enabled adapter decides the result.
                        If XInfo.Item("IPenabled") = True And XInfo.Item("Description").ToString.Contains("Virtual") = False Then
                            EnderecoMac = XInfo.Item("MacAddress")
                            If EnderecoMac.Contains(":") Then
                                ' WMI gives colon-separated MACs; "00:1a:2b:3c:4d:5e" comes back
                                ' as "00-1A-2B-3C-4D-5E". If no adapter qualifies, execution falls
                                ' through to the arp path.
                                Return EnderecoMac.Replace(":", "-").ToUpper
                            Else
                                Return EnderecoMac.ToUpper
                            End If
                        End If
                    Next
                End With
            ElseIf IsNumeric(Servidor.Trim) = False Then
                ' A host name is turned into the first address DNS returns, since the arp table is
                ' keyed by IP.
                Servidor = Dns.GetHostByName(Servidor).AddressList(0).ToString
            End If

            ServerStartInfo.FileName = "cmd"
            ServerStartInfo.RedirectStandardInput = True
            ServerStartInfo.RedirectStandardOutput = True
            ServerStartInfo.UseShellExecute = False
            ServerStartInfo.CreateNoWindow = True

            Server.StartInfo = ServerStartInfo
            Server.Start()

            ServerStreamReader = Server.StandardOutput
            ServerStreamWriter = Server.StandardInput
            ' Quotes and percent signs are removed from the server text before it is placed inside
            ' the quoted cmd argument.
            ServerStreamWriter.WriteLine("arp -a """ & Servidor.Trim.Replace("""", "").Replace("%", "") & """")
            ' Sending exit lets cmd terminate, which ReadToEnd needs to finish reading the output.
            ServerStreamWriter.WriteLine("exit")

            ' Splitting on single spaces makes each column of arp's padded output its own token,
            ' among many empty ones.
            Macs = ServerStreamReader.ReadToEnd.Split(" "c)
            ' Fewer than 48 tokens is treated as arp finding no entry for the host, and the module
            ' value VMacAddress is used instead.
            If Macs.Count >= 48 Then
                ' The loop reuses EnderecoMac, so if no token qualifies it ends holding the last
                ' token, and that is what is cleaned and returned below.
                For Each EnderecoMac In Macs
                    ' A token counts as a MAC when it is 17 characters long and each pair at
                    ' positions 1, 4, 7, 10, 13 and 16 keeps length 2 after
                    ' RetornaSomenteNumeroLetra; "00-1a-2b-3c-4d-5e" matches and is returned
                    ' uppercased with dashes kept.
                    If EnderecoMac.Length = 17 And (RetornaSomenteNumeroLetra(Mid(EnderecoMac, 1, 2)).Length = 2) And
                        (RetornaSomenteNumeroLetra(Mid(EnderecoMac, 4, 2)).Length = 2) And
                        (RetornaSomenteNumeroLetra(Mid(EnderecoMac, 7, 2)).Length = 2) And
                        (RetornaSomenteNumeroLetra(Mid(EnderecoMac, 10, 2)).Length = 2) And
                        (RetornaSomenteNumeroLetra(Mid(EnderecoMac, 13, 2)).Length = 2) And
                        (RetornaSomenteNumeroLetra(Mid(EnderecoMac, 16, 2)).Length = 2) Then
                        Return EnderecoMac.ToUpper
                    End If
                Next
            Else
                EnderecoMac = VMacAddress
            End If

            ServerStreamWriter.Close()
            ServerStreamReader.Close()
            ' Only this fallback path passes the result through RetornaSomenteNumeroLetra; the WMI
            ' and arp matches return it with separators.
            RetornoMacAddress = RetornaSomenteNumeroLetra(EnderecoMac.ToUpper)
            Return RetornoMacAddress
        Catch ex As Exception
            MsgBox("Não foi possivel obter mac adress" & vbCrLf & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Validates a CPF (up to 11 digits) or CNPJ with the mod-11 check-digit rule after keeping
    ''' only digits. Inputs longer than 11 digits, or with CPF False, go to the CNPJ branch; with
    ''' both flags False the function returns False.
    ''' </summary>
    Public Function CONSISTECPFCNPJ(ByVal ECPF As String, Optional ByVal CPF As Boolean = True, Optional ByVal CNPJ As Boolean = True, Optional ByVal TipoEntidade As String = "", Optional ByVal CodigoEntidade As String = "", Optional ByRef XCod As String = "") As Boolean

        ECPF = RetornaSomenteNumero(ECPF)

        Dim dig_1 As Integer
        Dim dig_2 As Integer
        Dim Dig_t1 As Integer
        Dim Dig_t2 As Integer
        If Len(ECPF) <= 11 And CPF = True Then
            ' Weighted sums for the first and second CPF check digits. For 11144477735 the first
            ' sum is 162 and the second 204.
            dig_1 = (Val(Mid(ECPF, 9, 1)) * 2) + (Val(Mid(ECPF, 8, 1)) * 3) + (Val(Mid(ECPF, 7, 1)) * 4) + (Val(Mid(ECPF, 6, 1)) * 5) + (Val(Mid(ECPF, 5, 1)) * 6) + (Val(Mid(ECPF, 4, 1)) * 7) + (Val(Mid(ECPF, 3, 1)) * 8) + (Val(Mid(ECPF, 2, 1)) * 9) + (Val(Mid(ECPF, 1, 1)) * 10)
            dig_2 = (Val(Mid(ECPF, 10, 1)) * 2) + (Val(Mid(ECPF, 9, 1)) * 3) + (Val(Mid(ECPF, 8, 1)) * 4) + (Val(Mid(ECPF, 7, 1)) * 5) + (Val(Mid(ECPF, 6, 1)) * 6) + (Val(Mid(ECPF, 5, 1)) * 7) + (Val(Mid(ECPF, 4, 1)) * 8) + (Val(Mid(ECPF, 3, 1)) * 9) + (Val(Mid(ECPF, 2, 1)) * 10) + (Val(Mid(ECPF, 1, 1)) * 11)
            ' Int(x / 11) * 11 subtracted from the sum gives the remainder: 162 leaves 8, so the
            ' digit is 11 - 8 = 3; 204 leaves 6, giving 5, which matches the input's last two
            ' digits.
            Dig_t1 = Int(dig_1 / 11)
            dig_1 = dig_1 - (Dig_t1 * 11)
            ' A remainder of 0 or 1 gives check digit 0.
            If dig_1 = 0 Or dig_1 = 1 Then dig_1 = 0 Else dig_1 = 11 - dig_1
            Dig_t2 = Int(dig_2 / 11)
            dig_2 = dig_2 - (Dig_t2 * 11)
            If dig_2 = 0 Or dig_2 = 1 Then dig_2 = 0 Else dig_2 = 11 - dig_2
            ' The length test makes an empty input return True.
            If (Val(Mid(ECPF, 10, 1)) <> dig_1 Or Val(Mid(ECPF, 11, 1)) <> dig_2) And Len(Trim(ECPF)) > 0 Then
                Return False
            Else
                Return True
            End If
        ElseIf CNPJ = True Then
            ' CNPJ weights run 2 to 9 from the right and then restart at 2, over 12 digits for the
            ' first check digit and 13 for the second.
            dig_1 = (Val(Mid(ECPF, 12, 1)) * 2) + (Val(Mid(ECPF, 11, 1)) * 3) + (Val(Mid(ECPF, 10, 1)) * 4) + (Val(Mid(ECPF, 9, 1)) * 5) + (Val(Mid(ECPF, 8, 1)) * 6) + (Val(Mid(ECPF, 7, 1)) * 7) + (Val(Mid(ECPF, 6, 1)) * 8) + (Val(Mid(ECPF, 5, 1)) * 9) + (Val(Mid(ECPF, 4, 1)) * 2) + (Val(Mid(ECPF, 3, 1)) * 3) + (Val(Mid(ECPF, 2, 1)) * 4) + (Val(Mid(ECPF, 1, 1)) * 5)
            dig_2 = (Val(Mid(ECPF, 13, 1)) * 2) + (Val(Mid(ECPF, 12, 1)) * 3) + (Val(Mid(ECPF, 11, 1)) * 4) + (Val(Mid(ECPF, 10, 1)) * 5) + (Val(Mid(ECPF, 9, 1)) * 6) + (Val(Mid(ECPF, 8, 1)) * 7) + (Val(Mid(ECPF, 7, 1)) * 8) + (Val(Mid(ECPF, 6, 1)) * 9) + (Val(Mid(ECPF, 5, 1)) * 2) + (Val(Mid(ECPF, 4, 1)) * 3) + (Val(Mid(ECPF, 3, 1)) * 4) + (Val(Mid(ECPF, 2, 1)) * 5) + (Val(Mid(ECPF, 1, 1)) * 6)
            Dig_t1 = Int(dig_1 / 11)
            dig_1 = dig_1 - (Dig_t1 * 11)
            If dig_1 = 0 Or dig_1 = 1 Then dig_1 = 0 Else dig_1 = 11 - dig_1
            Dig_t2 = Int(dig_2 / 11)
            dig_2 = dig_2 - (Dig_t2 * 11)
            If dig_2 = 0 Or dig_2 = 1 Then dig_2 = 0 Else dig_2 = 11 - dig_2
            ' Digits 13 and 14 must equal the computed check digits; shorter input reads missing
            ' positions as 0.
            If (Val(Mid(ECPF, 13, 1)) <> dig_1 Or Val(Mid(ECPF, 14, 1)) <> dig_2) And Len(Trim(ECPF)) > 0 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
    Public Function ConverteLetrasAcentuadas(Textox As String) As String
        Return Textox.Replace(" u00", "\u00").Replace("\u00c1", "Á").Replace("\u00c2", "Â").Replace("\u00c3", "Ã").Replace("\u00c4", "Ä") _
            .Replace("\u00c5", "Å").Replace("\u00c6", "Æ").Replace("\u00c7", "Ç").Replace("\u00c8", "È").Replace("\u00c9", "É") _
            .Replace("\u00ca", "Ê").Replace("\u00cb", "Ë").Replace("\u00cc", "Ì").Replace("\u00cd", "Í").Replace("\u00ce", "Î") _
            .Replace("\u00cf", "Ï").Replace("\u00d1", "Ñ").Replace("\u00d2", "Ò").Replace("\u00d3", "Ó").Replace("\u00d4", "Ô") _
            .Replace("\u00d5", "Õ").Replace("\u00d6", "Ö").Replace("\u00d8", "Ø").Replace("\u00d9", "Ù").Replace("\u00da", "Ú") _
            .Replace("\u00db", "Û").Replace("\u00dc", "Ü").Replace("\u00dd", "Ý").Replace("\u00df", "ß").Replace("\u00e0", "à") _
            .Replace("\u00e1", "á").Replace("\u00e2", "â").Replace("\u00e3", "ã").Replace("\u00e4", "ä").Replace("\u00e5", "å") _
            .Replace("\u00e6", "æ").Replace("\u00e7", "ç").Replace("\u00e8", "è").Replace("\u00e9", "é").Replace("\u00ea", "ê") _
            .Replace("\u00eb", "ë").Replace("\u00ec", "ì").Replace("\u00ed", "í").Replace("\u00ee", "î").Replace("\u00ef", "ï") _
            .Replace("\u00f0", "ð").Replace("\u00f1", "ñ").Replace("\u00f2", "ò").Replace("\u00f3", "ó").Replace("\u00f4", "ô") _
            .Replace("\u00f5", "õ").Replace("\u00f6", "ö").Replace("\u00f8", "ø").Replace("\u00f9", "ù").Replace("\u00fa", "ú") _
            .Replace("\u00fb", "û").Replace("\u00fc", "ü").Replace("u00e7", "ç").Replace("u00e8", "è").Replace("u00e9", "é") _
            .Replace("u00ea", "ê").Replace("u00ec", "ì").Replace("u00ed", "í").Replace("u00f2", "ò").Replace("u00f3", "ó") _
            .Replace("u00f5", "õ").Replace("u00f9", "ù").Replace("u00fa", "ú").Replace("u00e3", "ã").Replace("u00e4", "ä") _
            .Replace("u00eb", "ë").Replace("u00ef", "ï").Replace("u00f6", "ö").Replace("u00fc", "ü").Replace("u00c1", "Á") _
            .Replace("u00c2", "Â").Replace("u00c3", "Ã").Replace("u00c4", "Ä").Replace("u00c7", "Ç").Replace("u00c8", "È") _
            .Replace("u00c9", "É").Replace("u00ca", "Ê").Replace("u00cb", "Ë").Replace("u00cc", "Ì").Replace("u00cd", "Í") _
            .Replace("u00cf", "Ï").Replace("u00d2", "Ò").Replace("u00d3", "Ó").Replace("u00d4", "Ô").Replace("u00d5", "Õ") _
            .Replace("u00d6", "Ö").Replace("u00d9", "Ù").Replace("u00da", "Ú").Replace("u00db", "Û").Replace("u00dc", "Ü")
    End Function
    ''' <summary>
    ''' The batch runs on the ConexaoTaltatix server, so the CPU, MAC and disk values describe that machine.
    ''' An empty list comes back when nothing matches.
    ''' </summary>
    Public Function retornainfo()
        Dim sql As New SqlCommand
        Dim dtr As SqlDataReader

        Dim cpu1 As String
        Dim MAC1 As String
        Dim HD1 As String
        Dim lista As New List(Of ControleMacAddress)
        Try
            sql.Connection = New SqlConnection(ConexaoTaltatix)
            sql.Connection.Open()
            ' Each option is switched on only if its row exists in sys.configurations, with
            ' @Advance at 2 when both exist. After the query both are set back to 0 whatever they
            ' were before.
            sql.CommandText = "Declare @Advance As Int " +
                                "Select @Advance=(SELECT COUNT(1) FROM sys.configurations WHERE NAME = 'show advanced options') " +
                              "If @Advance=1 begin EXEC sp_configure 'show advanced options', '1' RECONFIGURE WITH OVERRIDE " +
                                "Select @Advance=(SELECT COUNT(1)+1 FROM sys.configurations WHERE NAME = 'xp_cmdshell') End " +
                                "If @Advance=2 Begin EXEC sp_configure 'xp_cmdshell', '1' RECONFIGURE WITH OVERRIDE End " +
                                "create table #T (CPU varchar(50)) insert into #T exec master.dbo.xp_cmdshell 'wmic CPU where (ProcessorId!=null) get ProcessorId | more +1' " +
                                "create table #U (MAC varchar(20)) insert into #U exec master.dbo.xp_cmdshell 'wmic NIC where (MACAddress!=null and NetConnectionStatus=2 and AdapterType Like ""Ethernet %"") get MACAddress | more +1' " +
                                "create table #O (HD varchar(50)) insert into #O exec master.dbo.xp_cmdshell 'wmic DISKDRIVE where (DeviceID Like ""\\\\.\\PHYSICALDRIVE0%"") get SerialNumber | more +1' " +
                                "Select distinct CPU, REPLACE(MAC,':','') AS MAC, REPLACE(REPLACE(HD,'-',''),'.','') AS HD From #T,#U,#O where len(CPU) > 1 and len(MAC) > 1 and len(HD) > 1 DROP TABLE #T, #U, #O " +
                              "If @Advance=2 Begin EXEC sp_configure 'xp_cmdshell', '0' RECONFIGURE WITH OVERRIDE Set @Advance=1 End " +
                                "If @Advance=1 Begin EXEC sp_configure 'show advanced options', '0' RECONFIGURE WITH OVERRIDE End "
            dtr = sql.ExecuteReader
            If dtr.HasRows Then
                While dtr.Read
                    ' The SQL has already removed colons, dashes and dots; these helpers remove
                    ' whatever else their filters reject, such as the trailing spaces and line
                    ' endings wmic leaves.
                    cpu1 = RetornaSomenteNumeroLetraHexadecimal(mCstr(dtr("CPU")))
                    MAC1 = RetornaSomenteNumeroLetraHexadecimal(mCstr(dtr("MAC")))
                    HD1 = RetornaSomenteNumeroLetra(mCstr(dtr("HD")))
                    Dim c As New ControleMacAddress With {
                            .CPU = cpu1,
                            .MAC = MAC1,
                            .HD = HD1
                        }
                    lista.Add(c)
                End While
                dtr.Close()
            End If
            Return lista
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            sql.Connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the given MAC, or any 17-character token in the full arp table, equals the
    ''' fixed value in the code after RetornaSomenteNumeroLetra and uppercasing. arp runs even when
    ''' the argument alone would decide.
    ''' </summary>
    Public Function macservidortaltatix(macservidor As String) As Boolean
        Dim ServerStreamReader As StreamReader
        Dim ServerStreamWriter As StreamWriter
        Try
            Dim Macs As String()
            Dim Server As Process = New Process
            Dim ServerStartInfo As ProcessStartInfo = New ProcessStartInfo
            ServerStartInfo.FileName = "cmd"
            ServerStartInfo.RedirectStandardInput = True
            ServerStartInfo.RedirectStandardOutput = True
            ServerStartInfo.UseShellExecute = False
            Server.StartInfo = ServerStartInfo
            Server.Start()

            ServerStreamReader = Server.StandardOutput
            ServerStreamWriter = Server.StandardInput
            ServerStreamWriter.WriteLine("arp -a ")
            ServerStreamWriter.WriteLine("exit")
            ' The whole arp output is read before comparing, so a match on the argument still
            ' waits for cmd to exit.
            Macs = ServerStreamReader.ReadToEnd.Split(" "c)

            If RetornaSomenteNumeroLetra(macservidor.ToUpper) = "C83A35131B58" Then
                Return True
            Else
                For Each ArMac As String In Macs
                    If ArMac.Length = 17 Then
                        ' Unlike GetMACAddressServidor, tokens here are only length-checked, so
                        ' the separator style does not matter.
                        If RetornaSomenteNumeroLetra(ArMac.ToUpper) = "C83A35131B58" Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            ' Any failure, including cmd not starting, is rethrown with only its message.
            Throw New Exception(ex.Message)
        Finally
            ServerStreamWriter.Close()
            ServerStreamReader.Close()
        End Try
    End Function
End Module
