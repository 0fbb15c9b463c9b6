' Helpers on Module1 that turn loosely typed input (Nothing, DBNull, blank or padded text, boxed
' values) into predictable strings, numbers, dates and booleans. The string filters walk the text
' one character at a time with 1-based Mid and build a new string from the characters in an
' allowed set, so Nothing becomes an empty result. The m-prefixed converters swap each empty form
' for a default before calling the VB conversion function, so only text that cannot be parsed
' still throws. The functions share no state and can be called in any order.
Imports MySql.Data.MySqlClient
Imports Integracao.Dao
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Security.Authentication
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports JWT
Imports JWT.Builder
Partial Module Module1

    ''' <summary>
    ''' True only when every character is a digit or an uppercase "P", the trimmed text starts with
    ''' P and RetornaSomenteNumero finds at least one digit. "P123" gives True, "123" fails the
    ''' first-letter test, and "p12" fails the loop because lowercase p is not allowed there. Empty
    ''' text skips the loop, but Mid("",1,1) is "" and not "P", so it also returns False.
    ''' </summary>
    Public Function TemNumeroESomenteLetraP(Texto As String) As Boolean
        Dim i As Integer
        Dim AchouNumeros As Boolean = True

        If Texto Is Nothing Then
            Texto = ""
            AchouNumeros = False
        End If

        If IsDBNull(Texto) Then
            Texto = ""
            AchouNumeros = False
        End If

        If Texto.Trim.Length = 0 Then
            AchouNumeros = False
        End If

        For i = 1 To Len(Texto)
            If Mid(Texto, i, 1) <> "0" And
               Mid(Texto, i, 1) <> "1" And
               Mid(Texto, i, 1) <> "2" And
               Mid(Texto, i, 1) <> "3" And
               Mid(Texto, i, 1) <> "4" And
               Mid(Texto, i, 1) <> "5" And
               Mid(Texto, i, 1) <> "6" And
               Mid(Texto, i, 1) <> "7" And
               Mid(Texto, i, 1) <> "8" And
               Mid(Texto, i, 1) <> "9" And
               Mid(Texto, i, 1) <> "P" Then
                AchouNumeros = False
                Exit For
            End If
        Next

        If Mid(Texto.Trim.ToUpper, 1, 1) <> "P" _
        Or RetornaSomenteNumero(Texto.Trim).Length = 0 Then
            AchouNumeros = False
        End If

        Return AchouNumeros
    End Function

    Public Function RetornaSomenteNaoNumero(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If


        For i = 1 To Len(Texto)
            ' Each character is tested alone, so digits are dropped and everything else is kept,
            ' e.g. "AB12C" becomes "ABC".
            If Not IsNumeric(Mid(Texto, i, 1)) Then
                NovoTexto = NovoTexto + Mid(Texto, i, 1)
            End If
        Next

        Return NovoTexto
    End Function

    Public Function RetornaSemEspaco(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If


        For i = 1 To Len(Texto)
            ' Only the ASCII space is removed. Tabs and other whitespace stay in the result.
            If Mid(Texto, i, 1) <> " " Then
                NovoTexto = NovoTexto + Mid(Texto, i, 1)
            End If
        Next

        Return NovoTexto
    End Function

    Public Function RetornaSomenteNumeroLetraHexadecimal(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If


        For i = 1 To Len(Texto)
            ' Codes 48-57 and 65-70 are 0-9 and uppercase A-F only, so lowercase hex digits are
            ' dropped: "0x1aF" becomes "01F".
            If (Asc(Mid(Texto, i, 1)) >= 48 And
                Asc(Mid(Texto, i, 1)) <= 57) Or
               (Asc(Mid(Texto, i, 1)) >= 65 And
                Asc(Mid(Texto, i, 1)) <= 70) Then
                NovoTexto = NovoTexto + Mid(Texto, i, 1)
            End If
        Next

        Return NovoTexto
    End Function

    Public Function RetornaSomenteNumeroLetra(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If

        For i = 1 To Len(Texto)
            ' The letter test runs on the uppercased character but the original is appended, so
            ' case is kept: "a-B 9" becomes "aB9". Only A-Z passes the letter test.
            If (Asc(Mid(Texto, i, 1)) >= 48 And
                Asc(Mid(Texto, i, 1)) <= 57) Or
               (Asc(UCase(Mid(Texto, i, 1))) >= 65 And
                Asc(UCase(Mid(Texto, i, 1))) <= 90) Then
                NovoTexto = NovoTexto + Mid(Texto, i, 1)
            End If
        Next

        Return NovoTexto
    End Function

    Public Function RetornaSomenteNumeroeBarra(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If


        For i = 1 To Len(Texto)
            ' Keeps digits and slashes only, e.g. "12/05-20" becomes "12/0520".
            If (Asc(Mid(Texto, i, 1)) >= 48 And
                Asc(Mid(Texto, i, 1)) <= 57) Or
                Mid(Texto, i, 1) = "/" Then
                NovoTexto = NovoTexto + Mid(Texto, i, 1)
            End If
        Next

        Return NovoTexto
    End Function

    Public Function RetornaSomenteNumeroVirgulaPonto(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If


        For i = 1 To Len(Texto)
            ' Keeps digits, commas and dots in their original order without checking them as a
            ' number: "R$ 1.234,56" becomes "1.234,56".
            If (Asc(Mid(Texto, i, 1)) >= 48 And
                Asc(Mid(Texto, i, 1)) <= 57) Or
                Mid(Texto, i, 1) = "," Or
                Mid(Texto, i, 1) = "." Then
                NovoTexto = NovoTexto + Mid(Texto, i, 1)
            End If
        Next

        Return NovoTexto
    End Function

    Public Function RetornaSomenteLetra(Texto As String) As String
        Dim i As Integer
        Dim NovoTexto As String = ""

        If Texto Is Nothing Then
            Texto = ""
        End If

        If IsDBNull(Texto) Then
            Texto = ""
        End If

        For i = 1 To Len(Texto)
            If (Asc(UCase(Mid(Texto, i, 1))) >= 65 And
                Asc(UCase(Mid(Texto, i, 1))) <= 90) Then
                ' Unlike the other filters, the kept letters are returned in uppercase: "ab1C"
                ' becomes "ABC".
                NovoTexto = NovoTexto + UCase(Mid(Texto, i, 1))
            End If
        Next

        Return NovoTexto
    End Function

    ''' <summary>
    ''' The parameter is untyped, so DBNull, Nothing, empty text and dates before 1900 all become
    ''' midnight on 01/01/2000. The Nothing check comes before any ToString call, so Nothing does
    ''' not cause a NullReferenceException there. Non-empty text that is not a date reaches CDate
    ''' unchanged and throws.
    ''' </summary>
    Public Function mCdateTime(value) As DateTime
        If IsDBNull(value) Then
            value = "01/01/2000 00:00:00"
        End If

        If value Is Nothing Then
            value = "01/01/2000 00:00:00"
        End If

        If value.ToString.Length = 0 Then
            value = "01/01/2000 00:00:00"
        End If

        If IsDate(value.ToString) Then
            If CDate(value.ToString) < CDate("01/01/1900") Then
                value = "01/01/2000 00:00:00"
            End If
        End If

        Return CDate(value)
    End Function

    ''' <summary>
    ''' Applies the same defaults as mCdateTime but returns CStr of the value rather than a Date.
    ''' Valid date text therefore comes back exactly as given, and only the 01/01/2000 default
    ''' replaces the empty, DBNull or pre-1900 forms.
    ''' </summary>
    Public Function mCdate(value) As String

        If IsDBNull(value) Then
            value = "01/01/2000"
        End If

        If value Is Nothing Then
            value = "01/01/2000"
        End If

        If value.ToString.Length = 0 Then
            value = "01/01/2000"
        End If

        If IsDate(value.ToString) Then
            If CDate(value.ToString) < CDate("01/01/1900") Then
                value = "01/01/2000"
            End If
        End If

        Return CStr(value)
    End Function

    Public Function mBool(value) As Boolean

        If IsDBNull(value) Then
            value = False
        Else
            If value Is Nothing Then
                value = False
            End If
        End If

        ' A blank or all-space value counts as False. Other text must be something CBool accepts,
        ' such as "True", "False" or a number, or CBool throws.
        If Len(Trim(value.ToString)) = 0 Then
            value = False
        End If

        Return CBool(value)

    End Function

    Public Function mCstr(value) As String

        If IsDBNull(value) Then
            value = ""
        Else
            If value Is Nothing Then
                value = ""
            End If
        End If

        If Len(Trim(value)) = 0 Then
            value = ""
        End If

        ' Each single quote becomes a space, so "D'Avila" becomes "D Avila" before the text goes
        ' to ConverteLetrasAcentuadas.
        value = value.ToString.Replace("'", " ")

        Return ConverteLetrasAcentuadas(CStr(value))

    End Function

    Public Function mCint(value, Optional NumeroDigitos = 0) As Long

        If IsDBNull(value) Then
            value = 0
        Else
            If value Is Nothing Then
                value = 0
            End If

            If value.ToString.Trim.Length = 0 Then
                value = 0
            Else
                ' Non-numeric text throws here, because CLng gets the trimmed string directly.
                value = CLng(value.ToString.Trim)
            End If

            ' For NumeroDigitos from 1 to 9, a value with more digits than allowed is replaced by
            ' 0 and not truncated. mCint("1234", 3) gives 0, and mCint("123", 3) gives 123.
            ' Negative values never exceed the limits, and NumeroDigitos above 9 has no effect.
            If NumeroDigitos > 0 Then
                If NumeroDigitos = 1 _
                    And value > 9 Then
                    value = 0
                ElseIf NumeroDigitos = 2 _
                    And value > 99 Then
                    value = 0
                ElseIf NumeroDigitos = 3 _
                    And value > 999 Then
                    value = 0
                ElseIf NumeroDigitos = 4 _
                    And value > 9999 Then
                    value = 0
                ElseIf NumeroDigitos = 5 _
                    And value > 99999 Then
                    value = 0
                ElseIf NumeroDigitos = 6 _
                    And value > 999999 Then
                    value = 0
                ElseIf NumeroDigitos = 7 _
                    And value > 9999999 Then
                    value = 0
                ElseIf NumeroDigitos = 8 _
                    And value > 99999999 Then
                    value = 0
                ElseIf NumeroDigitos = 9 _
                    And value > 999999999 Then
                    value = 0
                End If
            End If

        End If

        Return CLng(value)

    End Function

    Public Function mCdec(value) As Decimal

        If IsDBNull(value) Then
            value = 0.0
        Else
            If value Is Nothing Then
                value = 0.0
            End If

            If value.ToString.Trim.Length = 0 Then
                value = 0.0
            End If
        End If

        ' DBNull, Nothing and blank text become 0. Any other text is parsed by CDec and throws if
        ' it is not a number.
        Return CDec(value)

    End Function

    Public Function TemElementoNoXml(doc As XmlDocument, Str As String) As Boolean
        ' GetElementsByTagName searches the whole document at any depth, so a match anywhere
        ' counts.
        If doc.GetElementsByTagName(Str).Count > 0 Then
            TemElementoNoXml = True
        Else
            TemElementoNoXml = False
        End If
    End Function

    Public Function RetornaLetrasNumeroCaracteres(Str As String) As String
        Dim i As Integer
        Dim NovoStr As String = ""

        For i = 1 To Str.Length
            ' Control characters below code 32 become spaces, so the length is kept: "A" & vbTab &
            ' "B" becomes "A B".
            If Asc(Mid(Str, i, 1)) >= 32 Then
                NovoStr = NovoStr + Mid(Str, i, 1)
            Else
                NovoStr = NovoStr + " "
            End If

        Next

        Return NovoStr
    End Function

    Public Function ColocaEspaco(X As String, Y As Integer) As String
        ' The trimmed text is left-padded with spaces to width Y, so ("  42", 5) gives "   42".
        ' Longer text keeps only its rightmost Y characters, untrimmed: ("ABCDEF", 4) gives "CDEF"
        ' and ("1234 ", 4) gives "234 ".
        If Len(Trim(X)) < Y Then
            ColocaEspaco = Right(Space(200) & X.Trim, Y)
        Else
            ColocaEspaco = Right(X, Y)
        End If
    End Function

    Public Function ColocaZero(X As String, Y As Integer) As String
        ' Works like ColocaEspaco with zeros, so ("42", 5) gives "00042". The pad is only 20
        ' zeros, so a width above 20 plus the trimmed length returns fewer than Y characters.
        If Len(Trim(X)) < Y Then
            ColocaZero = Right(("00000000000000000000") & X.Trim, Y)
        Else
            ColocaZero = Right(X, Y)
        End If

    End Function

End Module
