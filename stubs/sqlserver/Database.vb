' One SQLite file per database, one shared connection behind a lock, so that two clients can
' write at once as SQL Server lets them. A client's transaction is the
' SQLite transaction; writes that other clients make meanwhile are kept in a list and made
' again after a rollback, so a rollback undoes only the work of the client that asked for it.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Enum ColumnKind
    Text
    Int
    BigInt
    Dec
    DateTime
End Enum

Public Class ResultColumn
    Public Name As String
    Public Kind As ColumnKind
    Public Precision As Byte
    Public Scale As Byte
    Public [Long] As Boolean
End Class

Public Class StatementResult
    Public Columns As List(Of ResultColumn)
    Public Rows As New List(Of Object())
    Public CurCmd As UShort
    Public Count As Long = -1
End Class

Public Class Database
    Public ReadOnly Name As String
    Public ReadOnly Gate As New Object
    Private ReadOnly Conn As SqliteConnection
    Private ReadOnly Owners As New List(Of Session)
    Private ReadOnly Writes As New List(Of LoggedWrite)
    ''' <summary>
    ''' Keyed by column name alone across all tables. Two tables with a same-named DECIMAL column
    ''' therefore share one precision and the larger scale, unlike SQL Server, which reports each
    ''' column's own declared type.
    ''' </summary>
    Private ReadOnly DecimalTypes As New Dictionary(Of String, Tuple(Of Byte, Byte))(StringComparer.OrdinalIgnoreCase)
    Private Current As Session

    Private Class LoggedWrite
        Public Owner As Session
        Public Statement As Statement
        Public Params As IDictionary(Of String, Object)
        Public RowId As Long
    End Class

    Public Sub New(name As String, file As String, schemaDir As String)
        Me.Name = name
        Dim isNew = Not IO.File.Exists(file)
        Conn = New SqliteConnection("Data Source=" & file)
        Conn.Open()
        RegisterFunctions()
        If isNew Then
            If Not IO.File.Exists(IO.Path.Combine(schemaDir, name & ".sql")) Then
                Conn.Close()
                IO.File.Delete(file)
                Throw New FileNotFoundException($"No schema {name}.sql in {schemaDir}")
            End If
            Dim script = ""
            For Each part In {name & ".sql", name & ".seed.sql"}
                Dim path = IO.Path.Combine(schemaDir, part)
                If IO.File.Exists(path) Then script &= IO.File.ReadAllText(path) & vbLf
            Next
            Try
                Exec("BEGIN;" & script & vbLf & "COMMIT;")
            Catch
                Conn.Close()
                IO.File.Delete(file)
                Throw
            End Try
            Console.WriteLine($"[sqlserver] created {file} from {schemaDir}")
        End If
        Exec("CREATE TABLE IF NOT EXISTS PocEnviaConta(IdPocEnviaConta INTEGER PRIMARY KEY AUTOINCREMENT, Data DATETIME, " &
             String.Join(", ", Enumerable.Range(1, 10).Select(Function(n) $"Arg{n} VARCHAR(100)")) & ")")
        LoadDecimalTypes()
    End Sub

    Private Sub Exec(sql As String)
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Precision and scale of every DECIMAL column by name (the reader gives the type without them).
    Private Sub LoadDecimalTypes()
        Dim tables As New List(Of String)
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = "SELECT name FROM sqlite_master WHERE type='table'"
            Using r = cmd.ExecuteReader()
                While r.Read()
                    tables.Add(r.GetString(0))
                End While
            End Using
        End Using
        For Each table In tables
            Using cmd = Conn.CreateCommand()
                cmd.CommandText = $"PRAGMA table_info(""{table}"")"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim m = Regex.Match(r.GetString(2), "^\s*(DECIMAL|NUMERIC)\s*\(\s*(\d+)\s*(?:,\s*(\d+))?\s*\)", RegexOptions.IgnoreCase)
                        If m.Success Then
                            Dim p = CByte(m.Groups(2).Value)
                            Dim s = If(m.Groups(3).Success, CByte(m.Groups(3).Value), CByte(0))
                            Dim known As Tuple(Of Byte, Byte) = Nothing
                            If DecimalTypes.TryGetValue(r.GetString(1), known) Then s = Math.Max(s, known.Item2)
                            DecimalTypes(r.GetString(1)) = Tuple.Create(p, s)
                        End If
                    End While
                End Using
            End Using
        Next
    End Sub

    ' T-SQL functions that SQLite lacks, and the server collation: NOCASE here ignores case and
    ' trailing blanks, as SQL_Latin1_General_CP1_CI_AS does.
    Private Sub RegisterFunctions()
        Conn.CreateCollation("NOCASE", Function(a, b) String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase))
        Conn.CreateFunction(Of Object)("getdate", Function() FormatDate(DateTime.Now), False)
        Conn.CreateFunction(Of Object)("scope_identity", Function() Current?.ScopeIdentity, False)
        Conn.CreateFunction(Of Object, Object)("len", Function(v) If(IsNull(v), Nothing, CObj(CLng(Str(v).TrimEnd(" "c).Length))), True)
        ' A negative count gives an empty string here, unlike SQL Server, whose SPACE returns NULL
        ' for a negative count.
        Conn.CreateFunction(Of Object, Object)("space", Function(n) If(IsNull(n), Nothing, CObj(New String(" "c, Math.Max(0, CInt(n))))), True)
        Conn.CreateFunction(Of Object, Object)("upper", Function(v) If(IsNull(v), Nothing, CObj(Str(v).ToUpperInvariant())), True)
        Conn.CreateFunction(Of Object, Object)("lower", Function(v) If(IsNull(v), Nothing, CObj(Str(v).ToLowerInvariant())), True)
        ' A negative length gives an empty string here for RIGHT and LEFT alike, unlike SQL
        ' Server, which raises an error for a negative length.
        Conn.CreateFunction(Of Object, Object, Object)("sqlright", Function(v, n) If(IsNull(v) OrElse IsNull(n), Nothing, CObj(Strings.Right(Str(v), Math.Max(0, CInt(n))))), True)
        Conn.CreateFunction(Of Object, Object, Object)("sqlleft", Function(v, n) If(IsNull(v) OrElse IsNull(n), Nothing, CObj(Strings.Left(Str(v), Math.Max(0, CInt(n))))), True)
        Conn.CreateFunction(Of Object, Object)("RetornaSomenteNumero", Function(v) If(IsNull(v), Nothing, CObj(New String(Str(v).Where(Function(c) Char.IsDigit(c)).ToArray()))), True)
        Conn.CreateFunction(Of Object, Object, Object)("sqlconvert", Function(type, v) Convert(CStr(type), v, Nothing), False)
        Conn.CreateFunction(Of Object, Object, Object, Object)("sqlconvert", Function(type, v, style) Convert(CStr(type), v, style), False)
        Conn.CreateFunction(Of Object, Object, Object, Object)("sqldatediff", Function(part, a, b) DateDiff(CStr(part), a, b), False)
    End Sub

    Private Shared Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Private Shared Function Str(v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
        Return CStr(v)
    End Function

    Public Shared Function ParseDate(v As Object) As DateTime?
        If IsNull(v) Then Return Nothing
        If TypeOf v Is DateTime Then Return CDate(v)
        Dim s = Str(v).Trim()
        If s.Length = 0 Then Return New DateTime(1900, 1, 1)
        Dim iso = IsoDate(s)
        If iso IsNot Nothing Then s = iso
        Dim d As DateTime
        If DateTime.TryParseExact(s, {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"},
                                  CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function

    ' CONVERT(type, value[, style]); style 103 is dd/mm/yyyy.
    Private Shared Function Convert(type As String, v As Object, style As Object) As Object
        If IsNull(v) Then Return Nothing
        If type.Contains("date") OrElse type.Contains("time") Then
            Dim d = ParseDate(v)
            ' A value that does not parse as a date gives NULL here, unlike SQL Server, which
            ' raises a conversion error.
            Return If(d.HasValue, FormatDate(If(type = "date", d.Value.Date, d.Value)), Nothing)
        End If
        If type.Contains("char") OrElse type.Contains("text") Then
            Dim d = If(TypeOf v Is String AndAlso Not IsNull(style), ParseDate(v), Nothing)
            ' Any style other than 103 is ignored here and the value comes back as stored, unlike
            ' SQL Server, which honours its other CONVERT styles.
            If d.HasValue AndAlso CInt(style) = 103 Then Return d.Value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            Return Str(v)
        End If
        ' Val reads only a leading number, so 'abc' gives 0 and '12abc' gives 12, unlike SQL
        ' Server, which raises a conversion error for such text.
        If type.Contains("int") Then Return CLng(Val(Str(v)))
        Return Val(Str(v))
    End Function

    ' DATEDIFF counts the boundaries of the unit crossed between a and b.
    Private Shared Function DateDiff(part As String, a As Object, b As Object) As Object
        Dim x = ParseDate(a)
        Dim y = ParseDate(b)
        If Not x.HasValue OrElse Not y.HasValue Then Return Nothing
        Dim s = x.Value
        Dim e = y.Value
        Select Case part
            Case "yy", "yyyy", "year" : Return CLng(e.Year - s.Year)
            Case "mm", "m", "month" : Return CLng((e.Year - s.Year) * 12 + e.Month - s.Month)
            Case "dd", "d", "day" : Return CLng((e.Date - s.Date).TotalDays)
            Case "hh", "hour" : Return CLng(Math.Floor((e - s.Date).TotalHours) - Math.Floor((s - s.Date).TotalHours))
            Case "mi", "n", "minute" : Return CLng(Math.Floor((e - s.Date).TotalMinutes) - Math.Floor((s - s.Date).TotalMinutes))
            ' Any part not named above counts seconds here, unlike SQL Server, which rejects an
            ' unknown datepart and also knows week, quarter and smaller units.
            Case Else : Return CLng(Math.Floor((e - s.Date).TotalSeconds) - Math.Floor((s - s.Date).TotalSeconds))
        End Select
    End Function

    ' Runs a batch's statements in order. Results of the statements that ran come back even when
    ' one fails; the failure is returned in [error] and the rest of the batch is skipped.
    Public Function Execute(session As Session, statements As List(Of Statement), params As IDictionary(Of String, Object), ByRef [error] As SqlFail) As List(Of StatementResult)
        Dim results As New List(Of StatementResult)
        SyncLock Gate
            Current = session
            Try
                For Each st In statements
                    Dim r = Run(st, params)
                    Dim rowId = If(r.CurCmd = CmdInsert AndAlso r.Count > 0, SQLitePCL.raw.sqlite3_last_insert_rowid(Conn.Handle), 0)
                    If r.CurCmd <> CmdSelect AndAlso Owners.Count > 0 Then
                        Writes.Add(New LoggedWrite With {.Owner = If(session.InTransaction, session, Nothing), .Statement = st, .Params = params, .RowId = If(r.Count = 1, rowId, 0)})
                    End If
                    If rowId > 0 Then session.ScopeIdentity = rowId
                    results.Add(r)
                Next
            Catch ex As SqlFail
                [error] = ex
            Catch ex As SqliteException
                Dim m = Regex.Match(ex.Message, "^SQLite Error \d+: '(.*)'\.$", RegexOptions.Singleline)
                ' Every SQLite error becomes number 102 here, so failures such as a duplicate key
                ' or a NULL in a NOT NULL column do not carry the numbers SQL Server gives them.
                [error] = New SqlFail(102, If(m.Success, m.Groups(1).Value, ex.Message))
            Catch ex As Exception
                [error] = New SqlFail(50000, ex.Message)
            Finally
                Current = Nothing
            End Try
        End SyncLock
        Return results
    End Function

    Private Function Run(st As Statement, params As IDictionary(Of String, Object)) As StatementResult
        Dim result As New StatementResult
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = st.Sql
            For Each p In st.Params
                Dim value As Object = Nothing
                If params Is Nothing OrElse Not params.TryGetValue(p.Substring(1), value) Then
                    Throw New SqlFail(137, $"Must declare the scalar variable ""{p}"".", 15)
                End If
                cmd.Parameters.AddWithValue(p, ToSqlite(value))
            Next
            Dim first = st.Sql.TrimStart().Split(" "c, "("c)(0).ToUpperInvariant()
            result.CurCmd = If(st.Procedure, 0US, If(first = "SELECT", CmdSelect, If(first = "INSERT", CmdInsert, If(first = "UPDATE", CmdUpdate, If(first = "DELETE", CmdDelete, 0US)))))
            Dim before = SQLitePCL.raw.sqlite3_total_changes(Conn.Handle)
            Using r = cmd.ExecuteReader()
                If r.FieldCount > 0 Then
                    Dim raw As New List(Of Object())
                    Dim types(r.FieldCount - 1) As String
                    While r.Read()
                        ' Without a declared type the reader names the first row's value type.
                        If raw.Count = 0 Then types = Enumerable.Range(0, r.FieldCount).Select(Function(i) r.GetDataTypeName(i)).ToArray()
                        Dim values(r.FieldCount - 1) As Object
                        For i = 0 To r.FieldCount - 1
                            values(i) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                        Next
                        raw.Add(values)
                    End While
                    If raw.Count = 0 Then
                        For i = 0 To r.FieldCount - 1
                            Try
                                types(i) = r.GetDataTypeName(i)
                            Catch ex As InvalidOperationException
                            End Try
                        Next
                    End If
                    result.Columns = New List(Of ResultColumn)
                    For i = 0 To r.FieldCount - 1
                        result.Columns.Add(Describe(r.GetName(i), If(types(i), ""), raw, i))
                    Next
                    result.Rows = raw
                    result.CurCmd = CmdSelect
                    result.Count = raw.Count
                End If
            End Using
            If result.CurCmd = CmdInsert OrElse result.CurCmd = CmdUpdate OrElse result.CurCmd = CmdDelete Then
                result.Count = SQLitePCL.raw.sqlite3_total_changes(Conn.Handle) - before
            End If
        End Using
        Return result
    End Function

    ' Parameter values as SQLite stores them: dates, and dd/mm/yyyy text, as ISO text.
    Private Shared Function ToSqlite(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is DateTime Then Return FormatDate(CDate(v))
        If TypeOf v Is String Then Return If(IsoDate(CStr(v)), v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function

    ' The TDS type of a result column, from its declared SQLite type or, for an expression,
    ' from the type of its first value. Values are converted in place; when they don't fit the
    ' type, the column goes as decimal (numbers) or text.
    Private Function Describe(name As String, declared As String, rows As List(Of Object()), i As Integer) As ResultColumn
        Dim c As New ResultColumn With {.Name = name}
        Dim decl = declared.ToUpperInvariant()
        If name.StartsWith("scope_identity", StringComparison.OrdinalIgnoreCase) Then
            c.Kind = ColumnKind.Dec : c.Precision = 38 : c.Scale = 0
        ElseIf decl.Contains("INT") Then
            c.Kind = If(decl.Contains("BIGINT"), ColumnKind.BigInt, ColumnKind.Int)
        ElseIf decl.StartsWith("DEC") OrElse decl.StartsWith("NUMERIC") OrElse decl.Contains("MONEY") Then
            Dim known As Tuple(Of Byte, Byte) = Nothing
            If Not DecimalTypes.TryGetValue(name, known) Then known = Tuple.Create(CByte(18), CByte(2))
            c.Kind = ColumnKind.Dec : c.Precision = known.Item1 : c.Scale = known.Item2
        ElseIf decl.Contains("DATE") OrElse decl.Contains("TIME") Then
            c.Kind = ColumnKind.DateTime
        ElseIf decl = "REAL" OrElse decl.Contains("FLOA") OrElse decl.Contains("DOUB") Then
            c.Kind = ColumnKind.Dec : c.Precision = 38 : c.Scale = 4
        Else
            c.Kind = ColumnKind.Text
        End If
        Dim converted(rows.Count - 1) As Object
        For r = 0 To rows.Count - 1
            Dim v = rows(r)(i)
            If v Is Nothing Then Continue For
            Select Case c.Kind
                Case ColumnKind.Int, ColumnKind.BigInt
                    Dim n As Long
                    If TypeOf v Is Long Then
                        n = CLng(v)
                    ElseIf Not Long.TryParse(Str(v).Trim(), n) Then
                        Return Describe(name, If(TypeOf v Is Double, "REAL", "TEXT"), rows, i)
                    End If
                    If n > Integer.MaxValue OrElse n < Integer.MinValue Then c.Kind = ColumnKind.BigInt
                    converted(r) = n
                Case ColumnKind.Dec
                    Dim d As Decimal
                    If Not Decimal.TryParse(Str(v).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return Describe(name, "TEXT", rows, i)
                    converted(r) = d
                Case ColumnKind.DateTime
                    Dim d = ParseDate(v)
                    If Not d.HasValue Then Return Describe(name, "TEXT", rows, i)
                    converted(r) = d.Value
                Case Else
                    converted(r) = Str(v)
            End Select
        Next
        For r = 0 To rows.Count - 1
            rows(r)(i) = converted(r)
        Next
        If c.Kind = ColumnKind.Text Then c.Long = converted.Any(Function(v) v IsNot Nothing AndAlso CStr(v).Length > 4000)
        ' SQL Server gives an expression without an alias an empty name.
        If Not Regex.IsMatch(name, "^[A-Za-z_][\w$#@]*$") Then c.Name = ""
        Return c
    End Function

    Public Sub BeginTransaction(session As Session)
        SyncLock Gate
            If Owners.Count = 0 Then Exec("BEGIN")
            Owners.Add(session)
        End SyncLock
    End Sub

    Public Sub Commit(session As Session)
        SyncLock Gate
            Owners.Remove(session)
            For Each w In Writes.Where(Function(x) x.Owner Is session)
                w.Owner = Nothing
            Next
            If Owners.Count = 0 Then
                Exec("COMMIT")
                Writes.Clear()
            End If
        End SyncLock
    End Sub

    ' Rolls back everything since BEGIN, then makes again the writes of the other clients; a
    ' row inserted again keeps the identity its client was given.
    Public Sub Rollback(session As Session)
        SyncLock Gate
            Owners.Remove(session)
            Exec("ROLLBACK")
            Writes.RemoveAll(Function(x) x.Owner Is session)
            Dim again = Writes.ToList()
            If Owners.Count > 0 Then Exec("BEGIN") Else Writes.Clear()
            If Verbose AndAlso again.Count > 0 Then Console.WriteLine($"[sqlserver] {Name}: rollback; {again.Count} writes of other clients made again")
            For Each w In again
                Try
                    Run(w.Statement, w.Params)
                    Dim table = Regex.Match(w.Statement.Sql, "^\s*INSERT\s+INTO\s+(""?[\w#]+""?)", RegexOptions.IgnoreCase).Groups(1).Value
                    Dim newId = SQLitePCL.raw.sqlite3_last_insert_rowid(Conn.Handle)
                    If w.RowId > 0 AndAlso table.Length > 0 AndAlso newId <> w.RowId Then Exec($"UPDATE {table} SET rowid = {w.RowId} WHERE rowid = {newId}")
                Catch ex As Exception
                    ' A write that fails on replay is only logged and stays undone, whereas a
                    ' rollback in SQL Server never undoes another session's writes.
                    Console.WriteLine($"[sqlserver] {Name}: replaying after rollback failed: {ex.Message}: {w.Statement.Sql}")
                End Try
            Next
        End SyncLock
    End Sub
End Class
