' The parts of SQL Server's TDS protocol (MS-TDS, version 7.4) that Mono's SqlClient uses:
' packets, the client's requests (PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql with typed
' parameters, transaction manager requests) and the server's tokens.
Imports System.IO
Imports System.Numerics
Imports System.Text

Public Module Tds
    Public Const PacketSqlBatch As Byte = 1
    Public Const PacketRpc As Byte = 3
    Public Const PacketReply As Byte = 4
    Public Const PacketAttention As Byte = 6
    Public Const PacketTransaction As Byte = 14
    Public Const PacketLogin7 As Byte = 16
    Public Const PacketPrelogin As Byte = 18

    Public Const StatusEndOfMessage As Byte = &H1
    Public Const StatusResetConnection As Byte = &H8
    Public Const StatusResetConnectionSkipTran As Byte = &H10

    Public Const DoneMore As UShort = &H1
    Public Const DoneError As UShort = &H2
    Public Const DoneCount As UShort = &H10
    Public Const DoneAttention As UShort = &H20

    Public Const CmdSelect As UShort = &HC1
    Public Const CmdInsert As UShort = &HC3
    Public Const CmdDelete As UShort = &HC4
    Public Const CmdUpdate As UShort = &HC5

    ' SQL_Latin1_General_CP1_CI_AS: code page 1252.
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public ReadOnly Ansi As Encoding = GetAnsi()

    Private Function GetAnsi() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    Public ReadOnly Epoch1900 As New DateTime(1900, 1, 1)
End Module

Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()
End Class

' Reads and writes whole messages, one or more packets each.
Public Class PacketStream
    Private ReadOnly S As Stream
    Public PacketSize As Integer = 4096

    Public Sub New(s As Stream)
        Me.S = s
    End Sub

    Public Function Read() As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim body As New MemoryStream
        Do
            Dim header = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            Dim length = header(2) * 256 + header(3)
            Dim payload = ReadExactly(length - 8)
            If payload Is Nothing Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = header(0), .Status = header(1)}
            body.Write(payload, 0, payload.Length)
            If (header(1) And StatusEndOfMessage) <> 0 Then Exit Do
        Loop
        msg.Data = body.ToArray()
        Return msg
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done = 0
        While done < count
            Dim n = S.Read(buffer, done, count - done)
            If n <= 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    Public Sub Write(type As Byte, payload As Byte())
        Dim chunk = PacketSize - 8
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim n = Math.Min(chunk, payload.Length - offset)
            Dim last = offset + n >= payload.Length
            Dim packet(n + 7) As Byte
            packet(0) = type
            packet(1) = If(last, StatusEndOfMessage, CByte(0))
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And &HFF)
            ' Bytes 4-5 (SPID) and byte 7 (window) stay zero in every packet, whereas SQL Server
            ' puts the session's process ID in bytes 4-5 of each packet it sends.
            packet(6) = packetId
            Buffer.BlockCopy(payload, offset, packet, 8, n)
            S.Write(packet, 0, packet.Length)
            offset += n
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
        S.Flush()
    End Sub
End Class

' Little-endian reader over a message body.
Public Class TdsReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        Me.Data = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Public Function U8() As Byte
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Public Function U32() As UInteger
        Pos += 4
        Return BitConverter.ToUInt32(Data, Pos - 4)
    End Function

    Public Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(Data, Pos - 8)
    End Function

    Public Function Bytes(count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Buffer.BlockCopy(Data, Pos, result, 0, count)
        Pos += count
        Return result
    End Function

    Public Function Unicode(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(Data, Pos, chars * 2)
        Pos += chars * 2
        Return s
    End Function

    Public Function BVarchar() As String
        Return Unicode(U8())
    End Function

    ' ALL_HEADERS: only the transaction descriptor matters, and the session already knows it.
    Public Sub SkipAllHeaders()
        Dim total = I32()
        Pos += total - 4
    End Sub

    ' A parameter's TYPE_INFO and value (MS-TDS 2.2.5.4-2.2.5.5), as a .NET value or Nothing.
    ' Dates come back as DateTime; DATE alone as DateTime at midnight.
    Public Function TypedValue() As Object
        Dim type = U8()
        Select Case type
            Case &H26, &H68, &H6D, &H6E                      ' INTN, BITN, FLTN, MONEYN
                U8()
                Dim len = U8()
                If len = 0 Then Return Nothing
                Select Case type
                    Case &H68 : Return U8() <> 0
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(Bytes(4), 0)), BitConverter.ToDouble(Bytes(8), 0))
                    Case &H6E
                        If len = 4 Then Return CDec(I32()) / 10000D
                        Dim hi = I32()
                        Return CDec((CLng(hi) << 32) Or U32()) / 10000D
                    Case Else
                        Select Case len
                            Case 1 : Return CLng(U8())
                            Case 2 : Return CLng(BitConverter.ToInt16(Bytes(2), 0))
                            Case 4 : Return CLng(I32())
                            Case Else : Return I64()
                        End Select
                End Select
            Case &H30 : Return CLng(U8())                    ' INT1
            Case &H32 : Return U8() <> 0                     ' BIT
            Case &H34 : Return CLng(BitConverter.ToInt16(Bytes(2), 0))
            Case &H38 : Return CLng(I32())                   ' INT4
            Case &H7F : Return I64()                         ' INT8
            Case &H3E : Return BitConverter.ToDouble(Bytes(8), 0)
            Case &H3D : Return ReadDateTime(8)               ' DATETIME
            Case &H6A, &H6C                                  ' DECIMALN, NUMERICN
                U8()
                U8()
                Dim scale = U8()
                Dim len = U8()
                If len = 0 Then Return Nothing
                Dim positive = U8() = 1
                Dim magnitude = New BigInteger(Bytes(len - 1), isUnsigned:=True)
                Dim value = CDec(magnitude) / CDec(BigInteger.Pow(10, scale))
                Return If(positive, value, -value)
            Case &H6F                                        ' DATETIMN
                U8()
                Dim len = U8()
                If len = 0 Then Return Nothing
                Return ReadDateTime(len)
            Case &H28                                        ' DATEN
                Dim len = U8()
                If len = 0 Then Return Nothing
                Return New DateTime(1, 1, 1).AddDays(ReadDays())
            Case &H2A                                        ' DATETIME2N
                Dim scale = U8()
                Dim len = U8()
                If len = 0 Then Return Nothing
                Dim timeBytes(7) As Byte
                Buffer.BlockCopy(Data, Pos, timeBytes, 0, len - 3)
                Pos += len - 3
                Dim units = BitConverter.ToInt64(timeBytes, 0)
                Return New DateTime(1, 1, 1).AddDays(ReadDays()).AddTicks(units * CLng(Math.Pow(10, 7 - scale)))
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD          ' (N)VARCHAR, (N)CHAR, VARBINARY, BINARY
                Dim maxLen = U16()
                If type <> &HA5 AndAlso type <> &HAD Then Bytes(5)
                Dim raw As Byte()
                If maxLen = &HFFFF Then
                    raw = ReadPlp()
                Else
                    Dim len = U16()
                    raw = If(len = &HFFFF, Nothing, Bytes(len))
                End If
                If raw Is Nothing Then Return Nothing
                Select Case type
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(raw)
                    Case &HA7, &HAF : Return Ansi.GetString(raw)
                    Case Else : Return raw
                End Select
            Case &H23, &H63, &H22                            ' TEXT, NTEXT, IMAGE
                I32()
                If type <> &H22 Then Bytes(5)
                Dim len = I32()
                If len = -1 Then Return Nothing
                Dim raw = Bytes(len)
                Select Case type
                    Case &H63 : Return Encoding.Unicode.GetString(raw)
                    Case &H23 : Return Ansi.GetString(raw)
                    Case Else : Return raw
                End Select
            Case Else
                ' Types not listed, such as UNIQUEIDENTIFIER, TIME, DATETIMEOFFSET, XML or
                ' SQL_VARIANT, fail here with error 8009, whereas SQL Server accepts them as
                ' parameters.
                Throw New SqlFail(8009, $"The incoming TDS parameter type 0x{type:X2} is not supported by the stand-in.")
        End Select
    End Function

    Private Function ReadDays() As Integer
        Dim b = Bytes(3)
        Return b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16)
    End Function

    Private Function ReadDateTime(len As Integer) As DateTime
        If len = 4 Then
            Dim days = U16()
            Return Epoch1900.AddDays(days).AddMinutes(U16())
        End If
        Dim d = I32()
        Dim ticks = U32()
        Return Epoch1900.AddDays(d).AddMilliseconds(Math.Round(ticks * 10D / 3D))
    End Function

    Private Function ReadPlp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk = I32()
            If chunk = 0 Then Exit Do
            ms.Write(Data, Pos, chunk)
            Pos += chunk
        Loop
        Return ms.ToArray()
    End Function
End Class

' Builds the tokens of one reply.
Public Class TokenWriter
    Private ReadOnly Ms As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Ms)

    Public Function ToArray() As Byte()
        W.Flush()
        Return Ms.ToArray()
    End Function

    Private Sub BVarchar(s As String)
        W.Write(CByte(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub UsVarchar(s As String)
        W.Write(CUShort(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        W.Write(type)
        BVarchar(newValue)
        BVarchar(oldValue)
    End Sub

    Public Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + newValue.Length + oldValue.Length))
        W.Write(type)
        W.Write(CByte(newValue.Length))
        W.Write(newValue)
        W.Write(CByte(oldValue.Length))
        W.Write(oldValue)
    End Sub

    Public Sub LoginAck()
        Const Name = "Microsoft SQL Server"
        W.Write(CByte(&HAD))
        W.Write(CUShort(1 + 4 + 1 + Name.Length * 2 + 4))
        W.Write(CByte(1))
        W.Write(New Byte() {&H74, 0, 0, 4})
        BVarchar(Name)
        W.Write(New Byte() {16, 0, 0, 1})
    End Sub

    Public Sub Done(token As Byte, status As UShort, curCmd As UShort, count As Long)
        W.Write(token)
        W.Write(status)
        W.Write(curCmd)
        W.Write(count)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        W.Write(CByte(&H79))
        W.Write(value)
    End Sub

    Public Sub ErrorToken(number As Integer, severity As Byte, message As String)
        If message.Length > 2000 Then message = message.Substring(0, 2000)
        Const Server = "standin"
        W.Write(CByte(If(severity > 10, &HAA, &HAB)))
        W.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + Server.Length * 2 + 1 + 4))
        W.Write(number)
        W.Write(CByte(1))
        W.Write(severity)
        UsVarchar(message)
        BVarchar(Server)
        BVarchar("")
        ' The line number is always 1 and the procedure name empty, whereas SQL Server reports the
        ' line of the batch that raised the error and the procedure it ran in.
        W.Write(1)
    End Sub

    Public Sub ColMetadata(columns As List(Of ResultColumn))
        W.Write(CByte(&H81))
        W.Write(CUShort(columns.Count))
        For Each c In columns
            W.Write(0)
            ' Every column gets user type 0 and flags 0x0001 (nullable, nothing else) whatever its
            ' definition, unlike SQL Server, which sets nullability, identity and updatability per
            ' column.
            W.Write(CUShort(&H1))
            Select Case c.Kind
                Case ColumnKind.Int, ColumnKind.BigInt
                    W.Write(CByte(&H26))
                    W.Write(CByte(If(c.Kind = ColumnKind.Int, 4, 8)))
                Case ColumnKind.Dec
                    W.Write(CByte(&H6A))
                    W.Write(DecimalLength(c.Precision))
                    W.Write(c.Precision)
                    W.Write(c.Scale)
                Case ColumnKind.DateTime
                    W.Write(CByte(&H6F))
                    W.Write(CByte(8))
                Case Else
                    W.Write(CByte(&HE7))
                    W.Write(CUShort(If(c.Long, &HFFFF, 8000)))
                    W.Write(Collation)
            End Select
            Dim name = If(c.Name.Length > 128, c.Name.Substring(0, 128), c.Name)
            BVarchar(name)
        Next
    End Sub

    Private Shared Function DecimalLength(precision As Byte) As Byte
        If precision <= 9 Then Return 5
        If precision <= 19 Then Return 9
        If precision <= 28 Then Return 13
        Return 17
    End Function

    ' Values were converted to each column's .NET type by the engine (Long, Decimal, DateTime,
    ' String) or are Nothing.
    Public Sub Row(columns As List(Of ResultColumn), values As Object())
        W.Write(CByte(&HD1))
        For i = 0 To columns.Count - 1
            Dim c = columns(i)
            Dim v = values(i)
            Select Case c.Kind
                Case ColumnKind.Int, ColumnKind.BigInt
                    If v Is Nothing Then
                        W.Write(CByte(0))
                    ElseIf c.Kind = ColumnKind.Int Then
                        W.Write(CByte(4))
                        W.Write(CInt(v))
                    Else
                        W.Write(CByte(8))
                        W.Write(CLng(v))
                    End If
                Case ColumnKind.Dec
                    If v Is Nothing Then
                        W.Write(CByte(0))
                    Else
                        Dim len = DecimalLength(c.Precision)
                        Dim d = Math.Round(CDec(v), c.Scale, MidpointRounding.AwayFromZero)
                        Dim scaled = New BigInteger(Math.Abs(d) * CDec(BigInteger.Pow(10, c.Scale)))
                        Dim magnitude(len - 2) As Byte
                        Dim b = scaled.ToByteArray(isUnsigned:=True)
                        ' A value too large for the column's byte length is sent with its high
                        ' bytes dropped, giving a different number, where SQL Server fails with an
                        ' arithmetic overflow error instead of sending it.
                        Buffer.BlockCopy(b, 0, magnitude, 0, Math.Min(b.Length, magnitude.Length))
                        W.Write(len)
                        W.Write(CByte(If(d < 0, 0, 1)))
                        W.Write(magnitude)
                    End If
                Case ColumnKind.DateTime
                    If v Is Nothing Then
                        W.Write(CByte(0))
                    Else
                        Dim t = CDate(v)
                        W.Write(CByte(8))
                        W.Write(CInt((t.Date - Epoch1900).TotalDays))
                        W.Write(CUInt(Math.Round(t.TimeOfDay.TotalMilliseconds * 0.3)))
                    End If
                Case Else
                    If c.Long Then
                        If v Is Nothing Then
                            W.Write(ULong.MaxValue)
                        Else
                            Dim b = Encoding.Unicode.GetBytes(CStr(v))
                            W.Write(CLng(b.Length))
                            If b.Length > 0 Then
                                W.Write(b.Length)
                                W.Write(b)
                            End If
                            W.Write(0)
                        End If
                    ElseIf v Is Nothing Then
                        W.Write(CUShort(&HFFFF))
                    Else
                        Dim b = Encoding.Unicode.GetBytes(CStr(v))
                        W.Write(CUShort(b.Length))
                        W.Write(b)
                    End If
            End Select
        Next
    End Sub
End Class

' An error to report as an ERROR token, so the client raises SqlException with this message.
Public Class SqlFail
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Byte

    Public Sub New(number As Integer, message As String, Optional severity As Byte = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class
