' Looks up delivery orders in a SQL Server database reached through ConexaoTaltatix, and provides
' character filters and validators for order numbers and similar text. PedidoJaProcessado,
' PedidoJaCancelado and PedidoExistente each build a SqlCommand, open their own connection, decide
' from whether the query returns rows, and close the connection in Finally. PedidoJaProcessado
' also copies the matched row into an IFood object the caller can read back. For app codes other
' than "I" and "H" it falls back from the IFood table to the Entrega table. The string helpers
' walk the text one character at a time with 1-based Mid, and most of them turn Nothing into ""
' before testing.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp
Partial Module Module1

#Region "Conexao"
#End Region


    ''' <summary>
    ''' Returns True when a row matches the trimmed Id and the app code, and copies that row's
    ''' fields into XPedido. XPedido is ByRef, so a caller who passes a variable holding Nothing
    ''' gets back the new IFood created here. Only the first row the reader returns is copied.
    ''' </summary>
    Public Function PedidoJaProcessado(ByVal Id As String, ByVal AppStr As String, Optional NumeroPedidoDelivery As String = "", Optional ByRef XPedido As IFood = Nothing) As Boolean
        ' Declared before Try so that the Finally block can reach the connection and close it.
        Dim cm = New SqlCommand

        Try
            Dim retorno As Boolean = False

            If XPedido Is Nothing Then
                XPedido = New IFood
            End If

            ' "I" and "H" put the app code into the SQL as a literal and look only in IFood. For
            ' example, "I" with no IFood row returns False without checking Entrega. Any other
            ' code is sent as @App and can fall back to Entrega.
            If AppStr = "I" Then

                ' Trimming the column with LTRIM/RTRIM and the parameter with Id.Trim means
                ' surrounding spaces on either side never prevent a match. For example, " 123 "
                ' matches a stored "123 ".
                cm.CommandText = "Select IdEntrega,NumEntrega,DataLeitura,App,NomeCliente,IdDelivery From IFood Where LTRIM(RTRIM(IdDelivery))=@IdDelivery And App='I'"
                cm.Parameters.Clear()
                cm.Parameters.Add("@IdDelivery", SqlDbType.VarChar).Value = Id.Trim
                ' Every call opens a fresh connection, and Finally closes it whatever path is
                ' taken.
                cm.Connection = New SqlConnection(ConexaoTaltatix)
                cm.Connection.Open()

                Using Reader = cm.ExecuteReader
                    If Reader.HasRows Then
                        Reader.Read()

                        ' AppDelivery comes from the branch's literal, not from the App column,
                        ' even though App is selected.
                        XPedido.AppDelivery = "I"
                        XPedido.DataLeitura = mCdate(Reader("DataLeitura"))
                        XPedido.IdDelivery = mCstr(Reader("IdDelivery"))
                        XPedido.IdEntrega = mCint(Reader("IdEntrega"), 0)
                        XPedido.NumEntrega = mCint(Reader("NumEntrega"), 0)
                        XPedido.NomeCliente = mCstr(Reader("NomeCliente"))

                        retorno = True
                    Else
                        retorno = False

                    End If
                    Reader.Close()
                End Using
            ElseIf AppStr = "H" Then
                cm.CommandText = "Select IdEntrega,NumEntrega,DataLeitura,App,NomeCliente,IdDelivery From IFood Where LTRIM(RTRIM(IdDelivery))=@IdDelivery And App='H'"
                cm.Parameters.Clear()
                cm.Parameters.Add("@IdDelivery", SqlDbType.VarChar).Value = Id.Trim
                cm.Connection = New SqlConnection(ConexaoTaltatix)
                cm.Connection.Open()

                Using Reader = cm.ExecuteReader
                    If Reader.HasRows Then
                        Reader.Read()

                        XPedido.AppDelivery = "H"
                        XPedido.DataLeitura = mCdate(Reader("DataLeitura"))
                        XPedido.IdDelivery = mCstr(Reader("IdDelivery"))
                        XPedido.IdEntrega = mCint(Reader("IdEntrega"), 0)
                        XPedido.NumEntrega = mCint(Reader("NumEntrega"), 0)
                        XPedido.NomeCliente = mCstr(Reader("NomeCliente"))
                        retorno = True
                    Else
                        retorno = False

                    End If
                    Reader.Close()
                End Using
            Else
                ' This is the general branch for any other app code. It tries IFood first and
                ' queries Entrega only when IFood has no row.
                cm.CommandText = "Select IdEntrega,NumEntrega,DataLeitura,App,NomeCliente,IdDelivery From IFood Where LTRIM(RTRIM(IdDelivery))=@IdDelivery And App=@App"
                cm.Parameters.Clear()
                cm.Parameters.Add("@IdDelivery", SqlDbType.VarChar).Value = Id.Trim
                cm.Parameters.Add("@App", SqlDbType.Char).Value = AppStr
                cm.Connection = New SqlConnection(ConexaoTaltatix)
                cm.Connection.Open()

                Using Reader = cm.ExecuteReader
                    If Reader.HasRows Then
                        Reader.Read()
                        XPedido.AppDelivery = AppStr
                        XPedido.DataLeitura = mCdate(Reader("DataLeitura"))
                        XPedido.IdDelivery = mCstr(Reader("IdDelivery"))
                        XPedido.IdEntrega = mCint(Reader("IdEntrega"), 0)
                        XPedido.NumEntrega = mCint(Reader("NumEntrega"), 0)
                        XPedido.NomeCliente = mCstr(Reader("NomeCliente"))
                        retorno = True
                    Else
                        ' The first reader and its connection are closed before cm.Connection is
                        ' replaced. Finally only sees the last connection assigned, so without
                        ' this the first one would stay open.
                        Reader.Close()
                        cm.Connection.Close()
                        ' The Entrega columns are aliased to the IFood names (Numero→NumEntrega,
                        ' DataC→DataLeitura, Delivery→App, NomCliente→NomeCliente,
                        ' NumeroPedidoDelivery→IdDelivery). This lets the same field reads below
                        ' fill XPedido.
                        cm.CommandText = "Select IdEntrega,Numero as NumEntrega,DataC as DataLeitura,Delivery as App,NomCliente as NomeCliente,NumeroPedidoDelivery as IdDelivery From Entrega Where LTRIM(RTRIM(NumeroPedidoDelivery))=@IdDelivery And Delivery=@App"
                        cm.Parameters.Clear()
                        cm.Parameters.Add("@IdDelivery", SqlDbType.VarChar).Value = Id.Trim
                        cm.Parameters.Add("@App", SqlDbType.Char).Value = AppStr
                        cm.Connection = New SqlConnection(ConexaoTaltatix)
                        cm.Connection.Open()
                        Using Reader1 = cm.ExecuteReader
                            If Reader1.HasRows Then
                                Reader1.Read()

                                XPedido.AppDelivery = AppStr
                                XPedido.DataLeitura = mCdate(Reader1("DataLeitura"))
                                XPedido.IdDelivery = mCstr(Reader1("IdDelivery"))
                                XPedido.IdEntrega = mCint(Reader1("IdEntrega"), 0)
                                XPedido.NumEntrega = mCint(Reader1("NumEntrega"), 0)
                                XPedido.NomeCliente = mCstr(Reader1("NomeCliente"))
                                Reader1.Close()
                                retorno = True
                            Else
                                Reader1.Close()
                                retorno = False
                            End If
                        End Using

                    End If
                    Reader.Close()
                End Using
            End If

            Return retorno

        Catch ex As Exception
            ' Callers receive a plain Exception that holds only the message text, so the original
            ' exception type, such as SqlException, is not available to them.
            Throw New Exception(ex.Message)
        Finally
            ' Finally also runs after the Return above, so the connection is closed on the found,
            ' not-found and failure paths alike.
            If cm.Connection.State <> ConnectionState.Closed Then
                cm.Connection.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Returns True when IFood has a row whose IdEntrega equals the trimmed Id, with the given app
    ''' code and Situacao 'C'. Only the presence of rows is tested; nothing is read from them.
    ''' </summary>
    Public Function PedidoJaCancelado(ByVal Id As String, ByVal AppStr As String) As Boolean
        Dim cm = New SqlCommand

        Try
            Dim retorno As Boolean = False

            ' The match is on IdEntrega here, not on IdDelivery as in PedidoJaProcessado, so the
            ' caller must pass the entry id.
            cm.CommandText = "Select IdEntrega From IFood Where IdEntrega=@IdEntrega And App=@App And Situacao='C'"
            cm.Parameters.Clear()
            cm.Parameters.Add("@IdEntrega", SqlDbType.Char).Value = Id.Trim
            cm.Parameters.Add("@App", SqlDbType.Char).Value = AppStr
            cm.Connection = New SqlConnection(ConexaoTaltatix)
            cm.Connection.Open()

            Using Reader = cm.ExecuteReader
                If Reader.HasRows Then
                    retorno = True
                Else
                    retorno = False
                End If
            End Using

            Return retorno

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cm.Connection.State <> ConnectionState.Closed Then
                cm.Connection.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Returns True when any IFood row has Code equal to the trimmed Id and the given app code. It
    ''' is an existence test only.
    ''' </summary>
    Public Function PedidoExistente(ByVal Id As String, ByVal AppStr As String) As Boolean
        Dim cm = New SqlCommand

        Try
            Dim retorno As Boolean = False

            ' Code is the column compared here, unlike the IdDelivery and IdEntrega lookups above.
            cm.CommandText = "Select IdIFood From IFood Where Code=@Code And App=@App"
            cm.Parameters.Clear()
            cm.Parameters.Add("@Code", SqlDbType.Char).Value = Id.Trim
            cm.Parameters.Add("@App", SqlDbType.Char).Value = AppStr
            cm.Connection = New SqlConnection(ConexaoTaltatix)
            cm.Connection.Open()

            Using Reader = cm.ExecuteReader
                If Reader.HasRows Then
                    retorno = True
                Else
                    retorno = False
                End If
            End Using

            Return retorno

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If cm.Connection.State <> ConnectionState.Closed Then
                cm.Connection.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Keeps, in their original order, the characters for which IsNumeric is True. Nothing becomes
    ''' "", so the result is "". For example, "(11) 9876-5432" gives "1198765432".
    ''' </summary>
    Public Function RetornaSomenteNumero(ByVal Texto As String) As String
        If Texto Is Nothing Then
            Texto = ""
        End If
        If IsDBNull(Texto) Then
            Texto = ""
        End If

        Dim c As Integer
        Dim Retorno As String = ""
        ' Mid is 1-based, so c runs from 1 to Len inclusive. Len of "" is 0, so the loop is
        ' skipped and "" is returned.
        For c = 1 To Len(Texto)
            If IsNumeric(Mid(Texto, c, 1)) = True Then
                Retorno = Retorno & Mid(Texto, c, 1)
            End If

        Next
        Return Retorno

    End Function
    ''' <summary>
    ''' Collects the digits that appear after the first "(" until a ")" is seen, and returns True
    ''' with them in Numero only if "(", at least one such digit and ")" all occur. "Mesa (1a2) x"
    ''' gives "12", because non-digits inside are skipped. "(1)(2)" gives "1". ")(5)" gives False,
    ''' because the early ")" stops all collection.
    ''' </summary>
    Public Function RetornaNumeroEntreParentesesAbreParentesesFecha(ByVal Texto As String, ByRef Numero As String) As Boolean
        Try


            'tem que ter uma letra "(", uma letra ")" e pode ter um numero no mieio
            Dim i As Integer
            Dim AchouAbreParentesesSTR As Boolean = False
            Dim AchouFechaParentesesStr As Boolean = False
            Dim AchouNumeroNoMeio As Boolean = False
            Dim NumeroEncontrado As String = ""
            ' Cleared first so that Numero is "" on every False return, including the Catch path.
            Numero = ""

            For i = 1 To Len(Texto)
                If Mid(Texto, i, 1) = "(" Then
                    AchouAbreParentesesSTR = True
                End If

                ' Digits count only while "(" has been seen and no ")" has been seen yet. A ")"
                ' anywhere earlier, even before the "(", blocks collection.
                If AchouAbreParentesesSTR And Not AchouFechaParentesesStr Then
                    If "0123456789".IndexOf(Mid(Texto, i, 1)) >= 0 Then
                        NumeroEncontrado += Mid(Texto, i, 1)
                        AchouNumeroNoMeio = True
                    End If
                End If

                ' This check comes after the digit test in the same iteration, and ")" is not a
                ' digit, so the order does not drop any digit.
                If Mid(Texto, i, 1) = ")" Then
                    AchouFechaParentesesStr = True
                End If
            Next

            ' All three flags are needed. "()" or "(5" both return False, and Numero stays "".
            If AchouAbreParentesesSTR And AchouNumeroNoMeio And AchouFechaParentesesStr Then
                Numero = NumeroEncontrado
                Return True
            Else
                Return False
            End If

        Catch
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Keeps the digits 0–9 and the letter O in either case, writing O in uppercase. For example,
    ''' "o1-2" gives "O12".
    ''' </summary>
    Public Function RetornaSomenteNumeroLetraO(ByVal Texto As String) As String

        If Texto Is Nothing Then
            Texto = ""
        End If
        If IsDBNull(Texto) Then
            Texto = ""
        End If

        Dim c As Integer
        Dim Retorno As String = ""
        For c = 1 To Len(Texto)
            ' Each character is compared against the explicit "0"–"9" list, not with IsNumeric, so
            ' only ASCII digits pass.
            If Mid(Texto, c, 1) = "0" Or Mid(Texto, c, 1) = "1" Or Mid(Texto, c, 1) = "2" Or Mid(Texto, c, 1) = "3" Or Mid(Texto, c, 1) = "4" Or Mid(Texto, c, 1) = "5" Or Mid(Texto, c, 1) = "6" Or Mid(Texto, c, 1) = "7" Or Mid(Texto, c, 1) = "8" Or Mid(Texto, c, 1) = "9" Or Mid(Texto, c, 1).ToUpper = "O" Then
                Retorno = Retorno & Mid(Texto, c, 1).ToUpper
            End If

        Next
        Return Retorno

    End Function
    ''' <summary>
    ''' The same filter as the O version, but for the letter P. For example, "p 10" gives "P10".
    ''' </summary>
    Public Function RetornaSomenteNumeroLetraP(ByVal Texto As String) As String

        If Texto Is Nothing Then
            Texto = ""
        End If
        If IsDBNull(Texto) Then
            Texto = ""
        End If

        Dim c As Integer
        Dim Retorno As String = ""
        For c = 1 To Len(Texto)
            If Mid(Texto, c, 1) = "0" Or Mid(Texto, c, 1) = "1" Or Mid(Texto, c, 1) = "2" Or Mid(Texto, c, 1) = "3" Or Mid(Texto, c, 1) = "4" Or Mid(Texto, c, 1) = "5" Or Mid(Texto, c, 1) = "6" Or Mid(Texto, c, 1) = "7" Or Mid(Texto, c, 1) = "8" Or Mid(Texto, c, 1) = "9" Or Mid(Texto, c, 1).ToUpper = "P" Then
                Retorno = Retorno & Mid(Texto, c, 1).ToUpper
            End If

        Next
        Return Retorno

    End Function
    ''' <summary>
    ''' True only when the text is not blank and every character is an ASCII digit. Nothing and ""
    ''' both give False, and so does "12 ", because of the space.
    ''' </summary>
    Public Function TemNumeroESomenteNumero(ByVal Texto As String) As Boolean
        Dim c As Integer
        Dim Retorno As Boolean = True

        If Texto Is Nothing Then
            Texto = ""
            Retorno = False
        End If
        If IsDBNull(Texto) Then
            Texto = ""
            Retorno = False
        End If

        ' The trim only catches all-blank text. The loop below runs over the untrimmed text, so
        ' any leading or trailing space also fails.
        If Texto.Trim.Length = 0 Then
            Retorno = False
        End If


        ' Stops at the first character outside "0"–"9". Once any earlier check has set Retorno to
        ' False, it stays False.
        For c = 1 To Len(Texto)
            If Mid(Texto, c, 1) <> "0" And Mid(Texto, c, 1) <> "1" And Mid(Texto, c, 1) <> "2" And Mid(Texto, c, 1) <> "3" And Mid(Texto, c, 1) <> "4" And Mid(Texto, c, 1) <> "5" And Mid(Texto, c, 1) <> "6" And Mid(Texto, c, 1) <> "7" And Mid(Texto, c, 1) <> "8" And Mid(Texto, c, 1) <> "9" Then
                Retorno = False
                Exit For
            End If

        Next

        Return Retorno

    End Function
    ''' <summary>
    ''' Like TemNumeroESomenteNumero, but "." is also allowed, without limiting how many appear or
    ''' where. "1.5" and "1.2.3" give True, "." alone gives True, and "1,5" gives False.
    ''' </summary>
    Public Function TemNumeroESomenteNumeroEPonto(ByVal Texto As String) As Boolean
        Dim c As Integer
        Dim Retorno As Boolean = True

        If Texto Is Nothing Then
            Texto = ""
            Retorno = False
        End If
        If IsDBNull(Texto) Then
            Texto = ""
            Retorno = False
        End If

        If Texto.Trim.Length = 0 Then
            Retorno = False
        End If

        ' The dot is the only extra character added to the digit list, so a comma or a space still
        ' fails.
        For c = 1 To Len(Texto)
            If Mid(Texto, c, 1) <> "0" And Mid(Texto, c, 1) <> "1" And Mid(Texto, c, 1) <> "2" And Mid(Texto, c, 1) <> "3" And Mid(Texto, c, 1) <> "4" And Mid(Texto, c, 1) <> "5" And Mid(Texto, c, 1) <> "6" And Mid(Texto, c, 1) <> "7" And Mid(Texto, c, 1) <> "8" And Mid(Texto, c, 1) <> "9" And Mid(Texto, c, 1) <> "." Then
                Retorno = False
                Exit For
            End If

        Next

        Return Retorno

    End Function
    ''' <summary>
    ''' Like TemNumeroESomenteNumero, but "-" is also allowed anywhere. "12-34" and "-" alone give
    ''' True, and "12 34" gives False.
    ''' </summary>
    Public Function TemNumeroESomenteNumeroETraco(ByVal texto As String) As Boolean
        Dim c As Integer
        Dim Retorno As Boolean = True

        If texto Is Nothing Then
            texto = ""
            Retorno = False
        End If
        If IsDBNull(texto) Then
            texto = ""
            Retorno = False
        End If

        If texto.Trim.Length = 0 Then
            Retorno = False
        End If

        ' The hyphen is the only extra character allowed alongside the digits.
        For c = 1 To Len(texto)
            If Mid(texto, c, 1) <> "0" And Mid(texto, c, 1) <> "1" And Mid(texto, c, 1) <> "2" And Mid(texto, c, 1) <> "3" And Mid(texto, c, 1) <> "4" And Mid(texto, c, 1) <> "5" And Mid(texto, c, 1) <> "6" And Mid(texto, c, 1) <> "7" And Mid(texto, c, 1) <> "8" And Mid(texto, c, 1) <> "9" And Mid(texto, c, 1) <> "-" Then
                Retorno = False
                Exit For
            End If

        Next

        Return Retorno

    End Function
    ''' <summary>
    ''' Returns True when the text is not blank and contains exactly one "-". It then stores the
    ''' text before and after the hyphen in the ByRef outputs. The characters of the two parts are
    ''' not tested: "12345-6789" gives "12345" and "6789", and "ab-cd" also gives True. On False the
    ''' outputs are left untouched.
    ''' </summary>
    Public Function TemSomenteNumeroAntesTemTracoTemSomenteNumeroDepois(ByVal Texto As String, ByRef NumeroAntesTraco As String, ByRef NumeroDepoisTraco As String) As Boolean
        '99999-9999
        Dim c As Integer = 1
        Dim Retorno As Boolean = True


        If Texto Is Nothing Then
            Texto = ""
            Retorno = False
        End If
        If IsDBNull(Texto) Then
            Texto = ""
            Retorno = False
        End If

        If Texto.Trim.Length = 0 Then
            Retorno = False
        End If

        ' Requiring exactly one hyphen means Split always yields two parts. "1-2-3" and "123" both
        ' fail here.
        If RetornaNumeroOcorrenciasCaracterNumaString(Texto, "-") <> 1 Then
            Retorno = False
        End If

        If Retorno Then
            Dim Partes() As String = Split(Texto, "-")
            If Partes.Count > 0 Then
                ' The c = 2 test comes before the c = 1 test. This way the first part, which
                ' raises c to 2, is not also stored as the after-hyphen part in the same
                ' iteration.
                For Each Parte In Partes

                    If c = 2 Then
                        NumeroDepoisTraco = Parte
                        c = c + 1
                    End If


                    If c = 1 Then
                        NumeroAntesTraco = Parte
                        c = c + 1
                    End If


                Next

            End If


        End If

        Return Retorno

    End Function
    ''' <summary>
    ''' Counts how many single characters of Texto equal Caracter, so a Caracter longer than one
    ''' character never matches. Texto.Length needs a non-Nothing string, which is why the caller
    ''' above turns Nothing into "" first.
    ''' </summary>
    Public Function RetornaNumeroOcorrenciasCaracterNumaString(ByVal Texto As String, ByVal Caracter As String) As Integer
        Dim c As Integer
        Dim QuantidadeCaracter As Integer = 0

        For c = 1 To Texto.Length
            If Mid(Texto, c, 1) = Caracter Then
                QuantidadeCaracter = QuantidadeCaracter + 1
            End If
        Next

        Return QuantidadeCaracter

    End Function
    ''' <summary>
    ''' True when the text is not blank and every character, uppercased, is one of the 26 letters
    ''' A–Z. Spaces, digits and accented letters such as "Ç" give False.
    ''' </summary>
    Public Function TemLetraESomenteLetra(ByVal Texto As String) As Boolean
        Dim c As Integer
        Dim Retorno As Boolean = True

        If Texto Is Nothing Then
            Texto = ""
            Retorno = False
        End If
        If IsDBNull(Texto) Then
            Texto = ""
            Retorno = False
        End If

        If Texto.Trim.Length = 0 Then
            Retorno = False
        End If


        For c = 1 To Len(Texto)
            ' The whole string is uppercased and then indexed at c, so lowercase letters pass.
            If "ABCDEFGHIJKLMNOPQRSTUVXWYZ".IndexOf(Mid(Texto.ToUpper, c, 1)) = -1 Then
                Retorno = False
                Exit For
            End If

        Next

        Return Retorno

    End Function
    ''' <summary>
    ''' After trimming, the first character must be a digit and every following character a letter
    ''' A–Z. "1ABC" and "7" give True, while "A1" and "12" give False.
    ''' </summary>
    Public Function TemUmNumeroDepoisLetras(ByVal Texto As String) As Boolean
        Dim c As Integer
        Dim Retorno As Boolean = True

        If Texto Is Nothing Then
            Texto = ""
            Retorno = False
        End If
        If IsDBNull(Texto) Then
            Texto = ""
            Retorno = False
        End If

        If Texto.Trim.Length = 0 Then
            Retorno = False
        End If

        ' Trimmed here, unlike the other validators, so surrounding spaces do not fail the
        ' character checks.
        Texto = Texto.Trim

        For c = 1 To Len(Texto)

            ' The c = 1 test decides the digit position, and only c > 1 requires letters. So a
            ' second digit, as in "12", fails.
            If c = 1 And "1234567890".IndexOf(Mid(Texto.ToUpper, c, 1)) = -1 Then
                Retorno = False
                Exit For
            End If

            If c > 1 And "ABCDEFGHIJKLMNOPQRSTUVXWYZ".IndexOf(Mid(Texto.ToUpper, c, 1)) = -1 Then
                Retorno = False
                Exit For
            End If


        Next

        Return Retorno

    End Function
    ''' <summary>
    ''' True when every character is a digit or an uppercase "O", the text starts with "O", and at
    ''' least one digit appears. "O123" gives True. "123O", "OO" and "o12" give False; "o12" fails
    ''' because lowercase o fails the loop.
    ''' </summary>
    Public Function TemNumeroESomenteLetraO(ByVal Texto As String) As Boolean

        Dim c As Integer
        Dim Retorno As Boolean = True

        If Texto Is Nothing Then
            Texto = ""
            Retorno = False
        End If
        If IsDBNull(Texto) Then
            Texto = ""
            Retorno = False
        End If

        If Texto.Trim.Length = 0 Then
            Retorno = False
        End If

        ' Only uppercase "O" is allowed here, and spaces are not trimmed. So " O1" already fails
        ' at this point.
        For c = 1 To Len(Texto)
            If Mid(Texto, c, 1) <> "0" And Mid(Texto, c, 1) <> "1" And Mid(Texto, c, 1) <> "2" And Mid(Texto, c, 1) <> "3" And Mid(Texto, c, 1) <> "4" And Mid(Texto, c, 1) <> "5" And Mid(Texto, c, 1) <> "6" And Mid(Texto, c, 1) <> "7" And Mid(Texto, c, 1) <> "8" And Mid(Texto, c, 1) <> "9" And Mid(Texto, c, 1) <> "O" Then
                Retorno = False
                Exit For
            End If

        Next

        ' This check runs even after the loop has failed, but it can only set Retorno to False. It
        ' requires "O" as the first character and at least one digit, using RetornaSomenteNumero.
        If Mid(Texto.Trim().ToUpper, 1, 1) <> "O" Or RetornaSomenteNumero(Texto.Trim).Length = 0 Then
            Retorno = False
        End If

        Return Retorno

    End Function

End Module
