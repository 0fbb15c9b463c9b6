' Helpers for the integration layer. One turns money text into a comma-decimal string. Another
' calls the Google Places details endpoint through RestSharp and folds the JSON address components
' into a GoogleAPILocalizacao.Endereco. Another reads the Ticket table to find the finalizer codes
' set up for an integration type, and the last maps short codes to two-digit codes. The methods
' share no module state and need no call order; the database lookup opens its own connection from
' Integracao.ConexaoTaltatix on each call. Failures are handled differently: the money formatter
' swallows exceptions, the address lookup returns an empty or partly filled Endereco, and the
' Ticket lookup rethrows.
Imports System.Data.SqlClient
Imports System.Management
Imports System.IO.Ports
Imports JWT
Imports JWT.Serializers
Imports JWT.Algorithms
Imports System.Drawing.Printing
Imports RestSharp
Imports Newtonsoft.Json

Partial Module Module1
    ''' <summary>
    ''' Normalizes a money string in three steps: blank input becomes "0.0", currency marks are
    ''' stripped, then the separators are rearranged so that a comma is the decimal mark. Any
    ''' exception, for example CDbl failing on non-numeric text, is caught, and the function then
    ''' returns Nothing.
    ''' </summary>
    Public Function RetornaValorFormatado(Valor As String, Optional DividirPor100 As Boolean = False) As String
        Try
            ' A Nothing or blank input is replaced with "0.0", which the dot-only rule below turns
            ' into "0,0".
            If IsDBNull(Valor) Then
                Valor = "0.0"
            Else
                If Valor Is Nothing Then
                    Valor = "0.0"
                End If
                If Valor.ToString.Trim.Length = 0 Then
                    Valor = "0.0"
                End If
            End If
            ' Removes "R$", then any lone "$", then every remaining "R" character anywhere in the
            ' text, so " R$ 12.50 " becomes "12.50".
            Valor = Valor.Replace("R$", "").Replace("$", "").Replace("R", "").Trim()
            ' There are four separator cases. With only a dot, "12.50" becomes "12,50". With only
            ' a comma, or with neither, the text is kept. With both, the comma is treated as the
            ' thousands mark, so "1,234.56" becomes "1234.56" and then "1234,56". A value like
            ' "1.234,56" takes that same path and becomes "1,23456".
            If Valor.IndexOf(".") >= 0 And Valor.IndexOf(",") = -1 Then 'tem ponto e não tem virgula
                Valor = Valor.Replace(".", ",") ' troco ponto por virgualA
            ElseIf Valor.IndexOf(".") = -1 And Valor.IndexOf(",") >= 0 Then 'tem virgula e não tem ponto
                Valor = Valor ' troco nada 
            ElseIf Valor.IndexOf(".") = -1 And Valor.IndexOf(",") = -1 Then 'não tem virgula e não tem ponto
                Valor = Valor ' troco nada 
            ElseIf Valor.IndexOf(".") >= 0 And Valor.IndexOf(",") >= 0 Then ' tem virgula e ponto
                Valor = Valor.Replace(",", "").Replace(".", ",") 'troco virgula por nada, e ponto por virgula
            End If
            ' Divides by 100, so "1250" becomes 12.5. CDbl and ToString both follow the current
            ' culture, so "12,50" is read as twelve and a half only where the comma is the decimal
            ' separator, and the output text takes that culture's format.
            If DividirPor100 Then Valor = (CDbl(Valor) / 100).ToString
            Return Valor
        Catch ex As Exception

        End Try
    End Function

    Public Function PegaLocalizacaoPorEnderecoGoogleAPI(Endereco As GoogleAPILocalizacao.Endereco) As GoogleAPILocalizacao.Endereco

    End Function
    ''' <summary>
    ''' Fetches place details for VPlace_id and copies the recognized address components into a new
    ''' Endereco; any field whose component type is absent keeps its default. An empty id, a non-OK
    ''' HTTP status or a response with no result skips all copying and returns the empty Endereco.
    ''' </summary>
    Public Function PegaEnderecoGoogleAPI(VPlace_id As String) As GoogleAPILocalizacao.Endereco
        Dim VEndereco As New GoogleAPILocalizacao.Endereco
        If VPlace_id.Length > 0 Then
            ' The place id is trimmed before it is appended to the query string.
            Dim client = New RestClient("https://maps.googleapis.com/maps/api/place/details/json?place_id=" & VPlace_id.Trim & "&key=YOUR_GOOGLE_API_KEY")
            Dim request = New RestRequest(Method.GET)

            ' Execute is synchronous and blocks the calling thread until the response arrives.
            Dim response As IRestResponse = client.Execute(request)
            If response.StatusCode = System.Net.HttpStatusCode.OK Then
                Dim VLoc As GoogleAPILocalizacao.Localizacao = JsonConvert.DeserializeObject(Of GoogleAPILocalizacao.Localizacao)(response.Content)
                If Not VLoc Is Nothing AndAlso Not VLoc.result Is Nothing Then
                    If VLoc.result.address_components.Count > 0 Then
                        ' Components are visited in response order, so if two carry the same
                        ' recognized type, the later one overwrites the field. Exit For leaves
                        ' only the inner loop over types, after a component's first recognized
                        ' type. A component typed both "sublocality_level_1" and "sublocality"
                        ' therefore sets Bairro once before moving to the next component.
                        For Each Item In VLoc.result.address_components
                            For Each Tipo In Item.types
                                Select Case Tipo
                                    Case "street_number"
                                        VEndereco.Numero = Item.long_name
                                        Exit For
                                    Case "route"
                                        VEndereco.Rua = Item.long_name
                                        Exit For
                                    Case "sublocality_level_1", "sublocality"
                                        VEndereco.Bairro = Item.long_name
                                        Exit For
                                    Case "administrative_area_level_2"
                                        VEndereco.Cidade = Item.long_name
                                        Exit For
                                    ' The state field takes short_name, while every other field
                                    ' takes long_name.
                                    Case "administrative_area_level_1"
                                        VEndereco.UF = Item.short_name
                                        Exit For
                                    Case "country"
                                        VEndereco.Pais = Item.long_name
                                        Exit For
                                    Case "postal_code"
                                        VEndereco.CEP = Item.long_name
                                        Exit For
                                End Select
                            Next
                        Next
                    End If
                End If
            End If
        End If
        Return VEndereco
    End Function
    ''' <summary>
    ''' For the integration named by Tipo, finds the first Ticket row whose integration-specific
    ''' finalizer column is non-blank and whose ValorTornaDescontoNoCupomFiscal is 'S', then returns
    ''' its codes through the three ByRef arguments. Returns True when a row is found. Returns False
    ''' when no row qualifies or Tipo matches no branch; in that case the ByRef arguments keep their
    ''' incoming values.
    ''' </summary>
    Public Function PegaCodigoPrimeiraFinalizadoraDeDesconto(ByRef Cod As String, ByRef CodTicket As String, ByRef CodFinalizadoraDelivery As String, Tipo As String) As Boolean
        Dim Cmd As New SqlClient.SqlCommand
        Try
            ' A new connection is opened on each call, and the Finally block closes it on every
            ' exit path, including the Return statements inside the Using blocks.
            Cmd.Connection = New SqlClient.SqlConnection(Integracao.ConexaoTaltatix)
            Cmd.Connection.Open()
            If Tipo = "IFood" Then
                ' Every branch runs this query shape against a different column.
                ' Len(Ltrim(Rtrim(col)))>0 rejects NULL and whitespace-only values, and
                ' IsNull(...,'') makes a NULL flag fail the 'S' test. Top 1 has no ORDER BY, so
                ' when several rows qualify, the server decides which one comes back.
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraIFood)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        ' As in every branch, Codigo goes through ColocaZero with 3 before it is
                        ' handed back as CodTicket.
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        ' Only this branch upper-cases the finalizer code; the other branches
                        ' return CodFinalizadora as stored.
                        Cod = mCstr(Dt("CodFinalizadora")).ToUpper
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraIFood"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "ZENVAFEN" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraZENVAFEN)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraZENVAFEN"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "Neemo" Then
                Cmd.CommandText = "Select  Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraNeemo)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraNeemo"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "Melrelio" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraMelrelio)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraMelrelio"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "Wabiz" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraWabiz)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraWabiz"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "Delivery Direto" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraDeliveryDireto)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraDeliveryDireto"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "Valvonex" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraValvonex)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraValvonex"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "UberEats" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraUberEats)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraUberEats"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "UaiRango" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraUaiRango)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraUaiRango"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "DeliveryMuch" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraDeliveryMuch)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraDeliveryMuch"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "ByFood" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraByFood)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraByFood"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "PediZap"
                    ' This branch filters on and reads the CodFinalizadora2RS column, not a column
                    ' named after its Tipo string.
                    Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadora2RS)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                    Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadora2RS"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "AnotaAi" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraAnotaAi)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraAnotaAi"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "Rappi" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraRappi)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraRappi"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "ELREBEX" Then
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraELREBEX)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraELREBEX"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            ElseIf Tipo = "PedZap" Then
                ' The Tipo strings "PediZap" and "PedZap" differ by one letter and select
                ' different columns, so the exact spelling passed in decides which branch runs.
                Cmd.CommandText = "Select Top 1 * from Ticket Where Len(Ltrim(Rtrim(CodFinalizadoraPedZap)))>0 And IsNull(ValorTornaDescontoNoCupomFiscal,'')='S'"
                Using Dt = Cmd.ExecuteReader()
                    If Dt.HasRows Then
                        Dt.Read()
                        CodTicket = ColocaZero(mCstr(Dt("Codigo")), 3)
                        Cod = mCstr(Dt("CodFinalizadora"))
                        CodFinalizadoraDelivery = mCstr(Dt("CodFinalizadoraPedZap"))
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End If
            ' Reached only when Tipo matches no branch: no query runs, and the Boolean result is
            ' its default, False.
            Exit Function
        Catch ex As Exception
            ' Any failure is rethrown as a new plain Exception that carries only the original
            ' message, so the caller sees neither the original exception type nor its stack trace.
            Throw New System.Exception(ex.Message)
        Finally
            Cmd.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Maps a short code to a two-digit code. "CHE" gives "02", "DIN" and any unlisted value give
    ''' "01", and every other listed code gives "05". Cod has no declared type, so it is compared as
    ''' an Object against the string cases.
    ''' </summary>
    Public Function PegaNaTabelaCadastroFinalizadoraIFood(Cod) As String
        Select Case Cod
            Case "CHE"
                Return "02"
            Case "RAM"
                Return "05"
            Case "DNREST"
                Return "05"
            Case "REC"
                Return "05"
            Case "RHIP"
                Return "05"
            Case "RDREST"
                Return "05"
            Case "VSREST"
                Return "05"
            Case "RED"
                Return "05"
            Case "MEREST"
                Return "05"
            Case "VIREST"
                Return "05"
            Case "DIN"
                Return "01"
            Case "VVREST"
                Return "05"
            Case "RSODEX"
                Return "05"
            Case "TRE"
                Return "05"
            Case "VALECA"
                Return "05"
            Case "VR_SMA"
                Return "05"
            Case "VIS"
                Return "05"
            Case Else
                Return "01"
        End Select
    End Function
End Module
