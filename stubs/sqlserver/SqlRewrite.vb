' Turns the T-SQL that Integracao sends into SQLite statements: strips
' SET DATEFORMAT, maps TOP, ISNULL, SUBSTRING, RIGHT, CONVERT, DATEDIFF, '+' on strings,
' SCOPE_IDENTITY/@@IDENTITY and dbo., turns dd/mm/yyyy literals into ISO text, compares
' literals and parameters with the case-insensitive collation, and splits the batch on ';'.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public Enum TokenKind
    Space
    Word
    Str
    Number
    Param
    Symbol
End Enum

Public Class Token
    Public Kind As TokenKind
    Public Text As String

    Public Sub New(kind As TokenKind, text As String)
        Me.Kind = kind
        Me.Text = text
    End Sub

    Public Function Is_(word As String) As Boolean
        Return (Kind = TokenKind.Word OrElse Kind = TokenKind.Symbol) AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

' One statement ready for SQLite; Procedure is set for EXEC Poc_EnviaConta.
Public Class Statement
    Public Sql As String
    Public Params As New List(Of String)
    Public Procedure As Boolean
End Class

Public Module SqlRewrite
    Private ReadOnly StringFunctions As String() = {"right", "left", "space", "ltrim", "rtrim", "upper", "lower", "substring", "replace"}
    Private ReadOnly Comparisons As String() = {"=", "<>", "!=", "<", ">", "<=", ">="}
    Private ReadOnly DmyDate As New Regex("^(\d{1,2})/(\d{1,2})/(\d{4})(?: (\d{1,2}):(\d{2})(?::(\d{2})(\.\d+)?)?)?$")

    Public Function Rewrite(sql As String, params As IDictionary(Of String, Object)) As List(Of Statement)
        Dim t = Tokenize(sql)
        For Each tok In t
            ' A word or symbol spelled xp_cmdshell or sp_configure anywhere in the batch, even as
            ' a column name, fails the whole batch with error 15281 before anything runs. SQL
            ' Server raises that error only when a disabled xp_cmdshell is executed, and runs
            ' sp_configure as a system procedure.
            If tok.Is_("xp_cmdshell") OrElse tok.Is_("sp_configure") Then
                Throw New SqlFail(15281, "SQL Server blocked access to procedure 'sys.xp_cmdshell' of component 'xp_cmdshell' because this component is turned off as part of the security configuration for this server.")
            End If
        Next
        StripSetDateFormat(t)
        Concatenation(t, params)
        Top(t)
        Functions(t)
        Comparisons_(t)
        Dim result As New List(Of Statement)
        For Each part In Split(t)
            Dim st = If(IsExec(part), PocEnviaConta(part), New Statement With {.Sql = String.Concat(part.Select(Function(x) x.Text)).Trim()})
            If st.Sql.Length = 0 Then Continue For
            For Each tok In part
                If tok.Kind = TokenKind.Param AndAlso Not st.Params.Contains(tok.Text) Then st.Params.Add(tok.Text)
            Next
            result.Add(st)
        Next
        Return result
    End Function

    Public Function Tokenize(sql As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim start = i
            If Char.IsWhiteSpace(c) Then
                While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i))
                    i += 1
                End While
                list.Add(New Token(TokenKind.Space, " "))
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                End While
                list.Add(New Token(TokenKind.Space, " "))
            ElseIf c = "'"c Then
                i += 1
                While i < sql.Length
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then
                            i += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    i += 1
                End While
                i = Math.Min(i + 1, sql.Length)
                list.Add(New Token(TokenKind.Str, sql.Substring(start, i - start)))
            ElseIf c = "["c Then
                ' A bracketed name ends at the first ']', whereas SQL Server reads ']]' inside
                ' brackets as one literal ']' in the identifier.
                Dim close = sql.IndexOf("]"c, i)
                If close < 0 Then close = sql.Length - 1
                list.Add(New Token(TokenKind.Word, """" & sql.Substring(i + 1, close - i - 1) & """"))
                i = close + 1
            ElseIf c = "@"c Then
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c)
                    i += 1
                End While
                list.Add(New Token(TokenKind.Param, sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                list.Add(New Token(TokenKind.Number, sql.Substring(start, i - start)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                    i += 1
                End While
                list.Add(New Token(TokenKind.Word, sql.Substring(start, i - start)))
            Else
                Dim two = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = "<=" OrElse two = ">=" OrElse two = "||" Then
                    list.Add(New Token(TokenKind.Symbol, two))
                    i += 2
                Else
                    list.Add(New Token(TokenKind.Symbol, c.ToString()))
                    i += 1
                End If
            End If
        End While
        Return list
    End Function

    ' Index of the next / previous token that is not blank, or -1.
    Private Function NextSig(t As List(Of Token), i As Integer) As Integer
        For j = i + 1 To t.Count - 1
            If t(j).Kind <> TokenKind.Space Then Return j
        Next
        Return -1
    End Function

    Private Function PrevSig(t As List(Of Token), i As Integer) As Integer
        For j = i - 1 To 0 Step -1
            If t(j).Kind <> TokenKind.Space Then Return j
        Next
        Return -1
    End Function

    ' Index of the parenthesis matching the one at i (searching forwards or backwards), or -1.
    Private Function Match(t As List(Of Token), i As Integer) As Integer
        Dim depth = 0
        Dim stepBy = If(t(i).Text = "(", 1, -1)
        Dim j = i
        While j >= 0 AndAlso j < t.Count
            If t(j).Text = "(" AndAlso t(j).Kind = TokenKind.Symbol Then depth += stepBy
            If t(j).Text = ")" AndAlso t(j).Kind = TokenKind.Symbol Then depth -= stepBy
            If depth = 0 Then Return j
            j += stepBy
        End While
        Return -1
    End Function

    Private Function IsSymbol(t As List(Of Token), i As Integer, s As String) As Boolean
        Return i >= 0 AndAlso t(i).Kind = TokenKind.Symbol AndAlso t(i).Text = s
    End Function

    Private Sub StripSetDateFormat(t As List(Of Token))
        For i = 0 To t.Count - 1
            If t(i).Is_("set") Then
                Dim j = NextSig(t, i)
                If j > 0 AndAlso t(j).Is_("dateformat") Then
                    Dim k = NextSig(t, j)
                    For Each x In {i, j, k}
                        If x >= 0 Then t(x) = New Token(TokenKind.Space, " ")
                    Next
                End If
            End If
        Next
    End Sub

    ' '+' becomes '||' when an operand is text: a literal, a string parameter, or a string
    ' function such as RIGHT, SPACE or LTRIM. Other '+' stay numeric (registr2 + 1).
    Private Sub Concatenation(t As List(Of Token), params As IDictionary(Of String, Object))
        For i = 0 To t.Count - 1
            If Not IsSymbol(t, i, "+") Then Continue For
            If IsText(t, PrevSig(t, i), params, False) OrElse IsText(t, NextSig(t, i), params, True) Then
                t(i) = New Token(TokenKind.Symbol, "||")
            End If
        Next
    End Sub

    Private Function IsText(t As List(Of Token), i As Integer, params As IDictionary(Of String, Object), forward As Boolean) As Boolean
        If i < 0 Then Return False
        Dim tok = t(i)
        If tok.Kind = TokenKind.Str Then Return True
        If tok.Kind = TokenKind.Param Then
            Dim v As Object = Nothing
            Return params IsNot Nothing AndAlso params.TryGetValue(tok.Text.Substring(1), v) AndAlso TypeOf v Is String
        End If
        Dim nameAt = -1
        If forward AndAlso tok.Kind = TokenKind.Word AndAlso IsSymbol(t, NextSig(t, i), "(") Then nameAt = i
        If Not forward AndAlso IsSymbol(t, i, ")") Then
            Dim open = Match(t, i)
            If open > 0 Then nameAt = PrevSig(t, open)
        End If
        If nameAt < 0 OrElse t(nameAt).Kind <> TokenKind.Word Then Return False
        Dim name = t(nameAt).Text.ToLowerInvariant()
        If StringFunctions.Contains(name) Then Return True
        If name = "convert" Then
            Dim typeAt = NextSig(t, NextSig(t, nameAt))
            Return typeAt > 0 AndAlso t(typeAt).Text.ToLowerInvariant().Contains("char")
        End If
        Return False
    End Function

    ' SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n, at the end of the
    ' statement or of the subquery that holds it.
    Private Sub Top(t As List(Of Token))
        Dim i = 0
        While i < t.Count
            If t(i).Is_("top") Then
                Dim before = PrevSig(t, i)
                If before >= 0 AndAlso (t(before).Is_("select") OrElse t(before).Is_("distinct")) Then
                    Dim n = NextSig(t, i)
                    Dim count As String = Nothing
                    Dim lastOfTop = n
                    ' Only a plain number or a parenthesized expression becomes the count, so in
                    ' TOP 10 PERCENT the word PERCENT stays in the statement and the limit is 10
                    ' rows, whereas SQL Server returns that percentage of the rows.
                    If n > 0 AndAlso t(n).Kind = TokenKind.Number Then
                        count = t(n).Text
                    ElseIf IsSymbol(t, n, "(") Then
                        Dim close = Match(t, n)
                        If close > 0 Then
                            count = String.Concat(t.Skip(n + 1).Take(close - n - 1).Select(Function(x) x.Text))
                            lastOfTop = close
                        End If
                    End If
                    If count IsNot Nothing Then
                        For k = i To lastOfTop
                            t(k) = New Token(TokenKind.Space, " ")
                        Next
                        Dim depth = 0
                        Dim j = lastOfTop + 1
                        While j < t.Count
                            If IsSymbol(t, j, "(") Then depth += 1
                            If IsSymbol(t, j, ")") Then
                                If depth = 0 Then Exit While
                                depth -= 1
                            End If
                            If depth = 0 AndAlso IsSymbol(t, j, ";") Then Exit While
                            j += 1
                        End While
                        t.Insert(j, New Token(TokenKind.Word, " LIMIT " & count & " "))
                    End If
                End If
            End If
            i += 1
        End While
    End Sub

    ' Function names, dbo., @@IDENTITY, date literals.
    Private Sub Functions(t As List(Of Token))
        Dim i = 0
        While i < t.Count
            Dim tok = t(i)
            ' In SQL Server @@IDENTITY also returns values a trigger inserted in another scope, so
            ' it can differ from SCOPE_IDENTITY(), which it becomes here.
            If tok.Kind = TokenKind.Param AndAlso tok.Text.Equals("@@identity", StringComparison.OrdinalIgnoreCase) Then
                t(i) = New Token(TokenKind.Word, "scope_identity()")
            ElseIf tok.Kind = TokenKind.Str Then
                ' Every literal shaped like dd/mm/yyyy becomes ISO text, even when it is plain
                ' text stored in a character column, and always day first since SET DATEFORMAT is
                ' dropped. SQL Server keeps such a literal unchanged unless it converts it to a
                ' date, and then follows the session's DATEFORMAT.
                Dim iso = IsoDate(tok.Text.Substring(1, tok.Text.Length - 2))
                If iso IsNot Nothing Then t(i) = New Token(TokenKind.Str, "'" & iso & "'")
            ElseIf tok.Kind = TokenKind.Word Then
                Dim nxt = NextSig(t, i)
                If tok.Is_("dbo") AndAlso IsSymbol(t, nxt, ".") Then
                    t(i) = New Token(TokenKind.Space, "")
                    t(nxt) = New Token(TokenKind.Space, "")
                ElseIf IsSymbol(t, nxt, "(") Then
                    Select Case tok.Text.ToLowerInvariant()
                        Case "isnull" : t(i) = New Token(TokenKind.Word, "ifnull")
                        Case "substring" : t(i) = New Token(TokenKind.Word, "substr")
                        Case "right" : t(i) = New Token(TokenKind.Word, "sqlright")
                        Case "left" : t(i) = New Token(TokenKind.Word, "sqlleft")
                        Case "convert", "datediff"
                            ' The first argument is a type or a date part: pass it as text.
                            ' CONVERT(VarChar(20), x, 103) -> sqlconvert('varchar', x, 103).
                            t(i) = New Token(TokenKind.Word, "sql" & tok.Text.ToLowerInvariant())
                            Dim first = NextSig(t, nxt)
                            If first > 0 AndAlso t(first).Kind = TokenKind.Word Then
                                Dim last = first
                                Dim afterType = NextSig(t, first)
                                If IsSymbol(t, afterType, "(") Then last = Match(t, afterType)
                                If last > 0 Then
                                    For k = first + 1 To last
                                        t(k) = New Token(TokenKind.Space, "")
                                    Next
                                    t(first) = New Token(TokenKind.Str, "'" & t(first).Text.ToLowerInvariant() & "'")
                                End If
                            End If
                    End Select
                End If
            End If
            i += 1
        End While
    End Sub

    ' A literal or parameter on the right of a comparison is compared with the server's
    ' collation (case-insensitive, trailing blanks ignored), as a SQL Server CI collation does
    ' even where the left side is an expression. LTRIM/RTRIM(text) compared with a number is
    ' compared as a number, as SQL Server converts it.
    Private Sub Comparisons_(t As List(Of Token))
        Dim i = 0
        While i < t.Count
            If t(i).Kind = TokenKind.Symbol AndAlso Comparisons.Contains(t(i).Text) Then
                Dim r = NextSig(t, i)
                If r > 0 AndAlso (t(r).Kind = TokenKind.Str OrElse t(r).Kind = TokenKind.Param) Then
                    ' SQLite's NOCASE folds only the ASCII letters A to Z, so 'É' and 'é' still
                    ' differ here, whereas the server's case-insensitive Latin1 collation treats
                    ' them as equal.
                    t.Insert(r + 1, New Token(TokenKind.Word, " COLLATE NOCASE"))
                ElseIf r > 0 AndAlso t(r).Kind = TokenKind.Number Then
                    Dim l = PrevSig(t, i)
                    If IsSymbol(t, l, ")") Then
                        Dim open = Match(t, l)
                        Dim nameAt = If(open > 0, PrevSig(t, open), -1)
                        If nameAt >= 0 AndAlso (t(nameAt).Is_("ltrim") OrElse t(nameAt).Is_("rtrim")) Then
                            t.Insert(l + 1, New Token(TokenKind.Word, " AS NUMERIC)"))
                            t.Insert(nameAt, New Token(TokenKind.Word, "CAST("))
                            i += 2
                        End If
                    End If
                End If
            End If
            i += 1
        End While
    End Sub

    Private Iterator Function Split(t As List(Of Token)) As IEnumerable(Of List(Of Token))
        Dim part As New List(Of Token)
        For Each tok In t
            If tok.Kind = TokenKind.Symbol AndAlso tok.Text = ";" Then
                Yield part
                part = New List(Of Token)
            Else
                part.Add(tok)
            End If
        Next
        Yield part
    End Function

    Private Function IsExec(part As List(Of Token)) As Boolean
        Dim first = NextSig(part, -1)
        Return first >= 0 AndAlso (part(first).Is_("exec") OrElse part(first).Is_("execute"))
    End Function

    ' EXEC Poc_EnviaConta a, b, ... is a procedure of the point-of-sale system: the stand-in
    ' records each call in table PocEnviaConta (Data, Arg1..Arg10) and reports success.
    Private Function PocEnviaConta(part As List(Of Token)) As Statement
        Dim nameAt = NextSig(part, NextSig(part, -1))
        If nameAt < 0 OrElse Not part(nameAt).Is_("Poc_EnviaConta") Then
            Dim name = If(nameAt < 0, "", part(nameAt).Text)
            Throw New SqlFail(2812, $"Could not find stored procedure '{name}'.")
        End If
        Dim args As New List(Of String)
        Dim current As New StringBuilder
        For Each tok In part.Skip(nameAt + 1)
            If tok.Kind = TokenKind.Symbol AndAlso tok.Text = "," Then
                args.Add(current.ToString().Trim())
                current.Clear()
            Else
                current.Append(tok.Text)
            End If
        Next
        If current.ToString().Trim().Length > 0 OrElse args.Count > 0 Then args.Add(current.ToString().Trim())
        If args.Count > 10 Then args = args.Take(10).ToList()
        Dim columns = String.Join(",", Enumerable.Range(1, args.Count).Select(Function(n) "Arg" & n))
        Dim values = String.Join(",", args.Select(Function(a) If(a.Length = 0, "NULL", a)))
        Dim sql = If(args.Count = 0, "INSERT INTO PocEnviaConta(Data) VALUES (getdate())",
                     $"INSERT INTO PocEnviaConta(Data,{columns}) VALUES (getdate(),{values})")
        Return New Statement With {.Sql = sql, .Procedure = True}
    End Function

    ' 'dd/mm/yyyy[ hh:mm[:ss[.fff]]]' (SET DATEFORMAT DMY) as ISO text, or Nothing.
    Public Function IsoDate(s As String) As String
        Dim m = DmyDate.Match(s.Trim())
        If Not m.Success Then Return Nothing
        Try
            Dim d As New DateTime(CInt(m.Groups(3).Value), CInt(m.Groups(2).Value), CInt(m.Groups(1).Value))
            If m.Groups(4).Success Then d = d.AddHours(CInt(m.Groups(4).Value)).AddMinutes(CInt(m.Groups(5).Value))
            If m.Groups(6).Success Then d = d.AddSeconds(CInt(m.Groups(6).Value))
            If m.Groups(7).Success Then d = d.AddMilliseconds(Math.Round(Double.Parse("0" & m.Groups(7).Value, CultureInfo.InvariantCulture) * 1000))
            Return FormatDate(d)
        Catch ex As ArgumentOutOfRangeException
            Return Nothing
        End Try
    End Function

    ' The one text form dates are stored and compared in.
    Public Function FormatDate(d As DateTime) As String
        Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture)
    End Function
End Module
