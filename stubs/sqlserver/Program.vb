' Stands in for SQL Server for Integracao's tests and runs: it listens on 127.0.0.1:1433 (TCP),
' speaks TDS as Mono's System.Data.SqlClient uses it, and runs the statements on SQLite, one
' file per database (taltatix2005, PreVendaConfianca), created from 003_Integracao/db when
' missing. It holds no SmallOffice database, refuses the xp_cmdshell batch and records calls of
' the point-of-sale procedure Poc_EnviaConta in table PocEnviaConta.
'
' Usage: dotnet run --project stubs/sqlserver [-- --port N] [--data DIR] [--schema DIR] [--verbose]
' or the environment variables SQLSTUB_PORT, SQLSTUB_DATA, SQLSTUB_SCHEMA, SQLSTUB_VERBOSE=1.
' Defaults: port 1433, data stubs/sqlserver/data, schema 003_Integracao/db.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Public Verbose As Boolean
    Private ReadOnly Databases As New Dictionary(Of String, Database)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Known As String() = {"taltatix2005", "PreVendaConfianca"}

    Sub Main(args As String())
        Dim projectDir = FindProjectDir()
        Dim port = CInt(Setting(args, "--port", "SQLSTUB_PORT", "1433"))
        Dim dataDir = Path.GetFullPath(Setting(args, "--data", "SQLSTUB_DATA", Path.Combine(projectDir, "data")))
        Dim schemaDir = Path.GetFullPath(Setting(args, "--schema", "SQLSTUB_SCHEMA", Path.Combine(projectDir, "..", "..", "003_Integracao", "db")))
        Verbose = args.Contains("--verbose") OrElse Environment.GetEnvironmentVariable("SQLSTUB_VERBOSE") = "1"
        Directory.CreateDirectory(dataDir)
        For Each name In Known
            Databases(name) = New Database(name, Path.Combine(dataDir, name & ".db"), schemaDir)
        Next

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"[sqlserver] SQL Server stand-in listening on 127.0.0.1:{port}, data {dataDir}")
        While True
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}
            t.Start()
        End While
    End Sub

    Private Function Setting(args As String(), flag As String, env As String, fallback As String) As String
        Dim i = Array.IndexOf(args, flag)
        If i >= 0 AndAlso i + 1 < args.Length Then Return args(i + 1)
        Dim v = Environment.GetEnvironmentVariable(env)
        Return If(String.IsNullOrEmpty(v), fallback, v)
    End Function

    ' The folder of SqlServerStandIn.vbproj, from the built program's folder upwards.
    Private Function FindProjectDir() As String
        Dim d = New DirectoryInfo(AppContext.BaseDirectory)
        While d IsNot Nothing
            If File.Exists(Path.Combine(d.FullName, "SqlServerStandIn.vbproj")) Then Return d.FullName
            d = d.Parent
        End While
        Return Directory.GetCurrentDirectory()
    End Function

    Public Function FindDatabase(name As String) As Database
        Dim db As Database = Nothing
        ' An empty database name falls back to the first known database, not to a login's default
        ' database as in SQL Server.
        Databases.TryGetValue(If(String.IsNullOrEmpty(name), Known(0), name), db)
        Return db
    End Function
End Module

' One client connection.
Public Class Session
    Private ReadOnly Client As TcpClient
    Private ReadOnly Packets As PacketStream
    Private Db As Database
    Private Shared NextTransaction As Long
    Private TransactionId As Long
    Public InTransaction As Boolean
    Public ScopeIdentity As Object

    Public Sub New(client As TcpClient)
        Me.Client = client
        client.NoDelay = True
        Packets = New PacketStream(client.GetStream())
    End Sub

    Public Sub Run()
        Try
            Do
                Dim msg = Packets.Read()
                If msg Is Nothing Then Exit Do
                Dim reply As New TokenWriter
                If (msg.Status And StatusResetConnection) <> 0 Then
                    If InTransaction AndAlso (msg.Status And StatusResetConnectionSkipTran) = 0 Then EndTransaction(False)
                End If
                Try
                    Select Case msg.Type
                        Case PacketPrelogin
                            Packets.Write(PacketReply, Prelogin())
                            Continue Do
                        Case PacketLogin7
                            Login(New TdsReader(msg.Data), reply)
                        Case PacketSqlBatch
                            Dim r As New TdsReader(msg.Data)
                            r.SkipAllHeaders()
                            Batch(r.Unicode((msg.Data.Length - r.Pos) \ 2), Nothing, reply)
                        Case PacketRpc
                            Rpc(New TdsReader(msg.Data), reply)
                        Case PacketTransaction
                            TransactionRequest(New TdsReader(msg.Data), reply)
                        Case PacketAttention
                            reply.Done(&HFD, DoneAttention, 0, 0)
                        Case Else
                            Throw New SqlFail(4002, $"The incoming TDS packet type {msg.Type} is not supported by the stand-in.")
                    End Select
                Catch ex As SqlFail
                    Console.WriteLine($"[sqlserver] error {ex.Number}: {ex.Message}")
                    reply = New TokenWriter
                    reply.ErrorToken(ex.Number, ex.Severity, ex.Message)
                    reply.Done(&HFD, DoneError, 0, 0)
                End Try
                Packets.Write(PacketReply, reply.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.WriteLine($"[sqlserver] connection error: {ex}")
        Finally
            If InTransaction Then EndTransaction(False)
            Client.Close()
        End Try
    End Sub

    ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP (no TLS at all), INSTOPT, MARS off.
    Private Function Prelogin() As Byte()
        Dim options As Byte() = {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF}
        Dim data As Byte() = {16, 0, 0, 0, 0, 0, 2, 0, 0}
        Return options.Concat(data).ToArray()
    End Function

    Private Sub Login(r As TdsReader, reply As TokenWriter)
        Dim packetSize = BitConverter.ToInt32(r.Data, 8)
        Dim field = Function(offset As Integer) As String
                        Dim at = BitConverter.ToUInt16(r.Data, offset)
                        Dim chars = BitConverter.ToUInt16(r.Data, offset + 2)
                        Return Text.Encoding.Unicode.GetString(r.Data, at, chars * 2)
                    End Function
        Dim user = field(40)
        Dim database = field(68)
        Db = FindDatabase(database)
        ' Only the user name is checked; the password in the login record is never read, unlike
        ' SQL Server, which refuses a wrong password.
        If Not user.Equals("sa", StringComparison.OrdinalIgnoreCase) OrElse Db Is Nothing Then
            If Db Is Nothing Then reply.ErrorToken(4060, 11, $"Cannot open database ""{database}"" requested by the login. The login failed.")
            reply.ErrorToken(18456, 14, $"Login failed for user '{user}'.")
            reply.Done(&HFD, DoneError, 0, 0)
            Console.WriteLine($"[sqlserver] login refused: user {user}, database {database}")
            Return
        End If
        If packetSize >= 512 AndAlso packetSize <= 32767 Then Packets.PacketSize = packetSize
        reply.EnvChange(1, Db.Name, "master")
        reply.EnvChange(7, Collation, New Byte() {})
        reply.EnvChange(4, Packets.PacketSize.ToString(), "4096")
        reply.LoginAck()
        reply.Done(&HFD, 0, 0, 0)
    End Sub

    ' RPC sp_executesql: statement, parameter declarations (not needed: each value carries its
    ' type), then the parameters.
    Private Sub Rpc(r As TdsReader, reply As TokenWriter)
        r.SkipAllHeaders()
        Dim nameLength = r.U16()
        Dim proc = If(nameLength = &HFFFF, "#" & r.U16(), r.Unicode(nameLength))
        r.U16()
        ' Procedure id 10 is sp_executesql. Every other procedure gets error 2812 here, even ones
        ' SQL Server has built in, such as sp_prepare.
        If proc <> "#10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            reply.ErrorToken(2812, 16, $"Could not find stored procedure '{proc}'.")
            reply.Done(&HFE, DoneError, 0, 0)
            Return
        End If
        Dim sql As String = Nothing
        Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim index = 0
        While Not r.AtEnd
            Dim name = r.BVarchar()
            r.U8()
            Dim value = r.TypedValue()
            If index = 0 Then
                sql = CStr(value)
            ElseIf index > 1 Then
                params(name.TrimStart("@"c)) = value
            End If
            index += 1
        End While
        Batch(sql, params, reply)
    End Sub

    Private Sub Batch(sql As String, params As Dictionary(Of String, Object), reply As TokenWriter)
        Dim rpc = params IsNot Nothing
        Dim doneToken As Byte = If(rpc, &HFF, &HFD)
        Dim [error] As SqlFail = Nothing
        Dim results As New List(Of StatementResult)
        ScopeIdentity = Nothing
        If Verbose Then Console.WriteLine($"[sqlserver] {Db?.Name}: {sql}" & If(rpc, " | " & String.Join(", ", params.Select(Function(p) $"@{p.Key}={If(p.Value, "NULL")}")), ""))
        Try
            If Db Is Nothing Then Throw New SqlFail(4060, "Not logged in.")
            results = Db.Execute(Me, Rewrite(sql, params), params, [error])
        Catch ex As SqlFail
            [error] = ex
        End Try
        For i = 0 To results.Count - 1
            Dim res = results(i)
            If res.Columns IsNot Nothing Then
                reply.ColMetadata(res.Columns)
                For Each row In res.Rows
                    reply.Row(res.Columns, row)
                Next
            End If
            Dim more = rpc OrElse [error] IsNot Nothing OrElse i < results.Count - 1
            Dim status = If(more, DoneMore, 0US) Or If(res.Count >= 0, DoneCount, 0US)
            reply.Done(doneToken, status, res.CurCmd, Math.Max(res.Count, 0))
        Next
        If [error] IsNot Nothing Then
            Console.WriteLine($"[sqlserver] {Db?.Name}: error {[error].Number}: {[error].Message} | {sql}")
            reply.ErrorToken([error].Number, [error].Severity, [error].Message)
        End If
        If rpc Then
            reply.ReturnStatus(If([error] Is Nothing, 0, -6))
            reply.Done(&HFE, If([error] Is Nothing, 0US, DoneError), 0, 0)
        ElseIf [error] IsNot Nothing OrElse results.Count = 0 Then
            reply.Done(&HFD, If([error] Is Nothing, 0US, DoneError), 0, 0)
        End If
    End Sub

    ' Transaction manager requests: 5 begin, 7 commit, 8 rollback.
    Private Sub TransactionRequest(r As TdsReader, reply As TokenWriter)
        r.SkipAllHeaders()
        Dim request = r.U16()
        Select Case request
            Case 5
                If InTransaction Then
                    reply.ErrorToken(3902, 16, "The stand-in supports one transaction per connection.")
                    reply.Done(&HFD, DoneError, 0, 0)
                    Return
                End If
                ' The isolation level and transaction name in the begin request are not read.
                ' Every transaction here is part of one SQLite transaction shared with other
                ' clients, unlike SQL Server, which applies the requested isolation level.
                Db.BeginTransaction(Me)
                InTransaction = True
                TransactionId = Interlocked.Increment(NextTransaction)
                reply.EnvChange(8, BitConverter.GetBytes(TransactionId), New Byte() {})
            Case 7, 8
                If Not InTransaction Then
                    reply.ErrorToken(3902, 16, $"The {If(request = 7, "COMMIT", "ROLLBACK")} TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                    reply.Done(&HFD, DoneError, 0, 0)
                    Return
                End If
                Dim id = TransactionId
                EndTransaction(request = 7)
                reply.EnvChange(CByte(If(request = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(id))
            Case Else
                reply.ErrorToken(4002, 16, $"Transaction request {request} is not supported by the stand-in.")
                reply.Done(&HFD, DoneError, 0, 0)
                Return
        End Select
        reply.Done(&HFD, 0, 0, 0)
    End Sub

    Private Sub EndTransaction(commit As Boolean)
        InTransaction = False
        If commit Then Db.Commit(Me) Else Db.Rollback(Me)
    End Sub
End Class
