' Fills DataGridView1 with orders from the database for a reading-date range, optionally narrowed
' by delivery number, delivery id or customer name. One SqlCommand on one connection runs two
' queries in turn. The first reads the Config row, whose two minute limits go into the delivery
' and pickup text boxes and a form-level variable. The second reads the joined IFood and Entrega
' rows and turns each one into a 16-value grid row; its App letter picks the platform name, and
' its Situacao and TipoLcto codes pick the status text, color and type flag. When the grid ends up
' with rows, the last one is made current and passed to ExibeEntrega, and any error is shown in a
' message box.
Imports System.Data.SqlClient
Imports RestSharp
Imports JWT
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Mail
Imports System.Management
Imports System.Data.Odbc
Imports System.Net.Security

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Works through side effects on the form: it writes text boxes, a form-level variable and
    ''' DataGridView1, then calls ExibeEntrega. DataInicial and DataFinal are date text without a
    ''' time, because the code appends the start and end of day to them. The three optional filters
    ''' are off at their defaults (0 or blank).
    ''' </summary>
    Function BuscaListaEntregas(DataInicial As String, DataFinal As String,
                                Optional NumeroEntrega As Long = 0,
                                Optional IdDelivery As String = "",
                                Optional NomeCliente As String = "")

        ' One command object is reused for both queries, so both run on the same connection, which
        ' is opened once below and closed in the Finally block.
        Dim TCom As New SqlClient.SqlCommand

        Try
            ' Only the first Config row is read; its two minute limits feed the delivery and
            ' pickup time boxes.
            TCom.CommandText = "Select PrazoMinutosEntregaAposExpedicaoIntegracao,PrazoMinutosRetirada From Config"
            TCom.Connection = New SqlConnection(ConexaoTaltatix)
            TCom.Connection.Open()
            Using TReader As SqlClient.SqlDataReader = TCom.ExecuteReader
                ' With an empty Config table, the boxes and
                ' VPrazoMinutosEntregaAposExpedicaoIntegracao keep whatever values they had before
                ' this call.
                If TReader.HasRows = True Then
                    TReader.Read()
                    TxTempoEntrega.Text = mCint(TReader("PrazoMinutosEntregaAposExpedicaoIntegracao"), 0)
                    TxTempoRetirada.Text = mCint(TReader("PrazoMinutosRetirada"), 0)
                    ' The variable takes the box's text right after it is set, so both carry the
                    ' same figure; for a stored 45 the box shows "45" and the variable is assigned
                    ' from that text.
                    VPrazoMinutosEntregaAposExpedicaoIntegracao = TxTempoEntrega.Text
                End If
                TReader.Close()
            End Using
            ' Set DateFormat DMY runs as the first statement of the same batch, ahead of the
            ' Select. The left join keeps IFood rows with no matching Entrega, and for those rows
            ' IntegracaoManual, RetirarBalcao and NomCliente come back null.
            TCom.CommandText = "Set DateFormat DMY Select A.*,B.IntegracaoManual,B.RetirarBalcao" &
                               " From IFood A Left Join Entrega B On (A.IdEntrega=B.IdEntrega)" &
                               " Where A.DataLeitura Between @Data1 And @Data2"
            ' Each optional filter is appended only when set: NumeroEntrega must be above 0, and
            ' the strings must have non-blank text, so a value of spaces counts as no filter. With
            ' the defaults (0, "", "") the query is just the date range.
            If NumeroEntrega > 0 Then
                TCom.CommandText = TCom.CommandText + " And A.NumEntrega=@NumEntrega"
            End If
            If IdDelivery.Trim.Length > 0 Then
                TCom.CommandText = TCom.CommandText + " And A.IdDelivery=@IdDelivery"
            End If
            ' The name is compared with Like exactly as passed, and no wildcards are added here,
            ' so a partial match needs the caller to include % itself. Because the column comes
            ' from the left-joined table, this filter drops every IFood row without an Entrega, as
            ' null never matches Like.
            If NomeCliente.Trim.Length > 0 Then
                TCom.CommandText = TCom.CommandText + " And B.NomCliente Like @NomCliente"
            End If
            ' Sorting by IdIFood sets the grid order, so the row with the highest IdIFood comes
            ' last and is the one made current at the end.
            TCom.CommandText = TCom.CommandText + " Order by A.IdIFood"
            TCom.Parameters.Clear()
            ' The range covers whole days: the first date from midnight and the last up to
            ' 23:59:59, so passing the same date twice returns that single day. Strings are
            ' assigned to DateTime parameters and converted when the command runs, so the text
            ' must be a date that conversion accepts.
            TCom.Parameters.Add("@Data1", SqlDbType.DateTime).Value = DataInicial + " 00:00"
            TCom.Parameters.Add("@Data2", SqlDbType.DateTime).Value = DataFinal + " 23:59:59"
            ' All five parameters are always added, even when the filters above left their
            ' placeholders out; SQL Server accepts declared parameters that the statement never
            ' uses, so no branching is needed here.
            TCom.Parameters.Add("@NumEntrega", SqlDbType.BigInt).Value = NumeroEntrega
            ' No Size is set for the Char and VarChar parameters, so the length is taken from the
            ' value passed.
            TCom.Parameters.Add("@IdDelivery", SqlDbType.Char).Value = IdDelivery
            TCom.Parameters.Add("@NomCliente", SqlDbType.VarChar).Value = NomeCliente
            Using TReader As SqlClient.SqlDataReader = TCom.ExecuteReader
                If TReader.HasRows = True Then
                    ' Rows are appended to DataGridView1 without clearing it first, so rows
                    ' already in the grid stay and the new ones follow them.
                    Do While TReader.Read
                        Dim xApp As String = ""

                        ' Maps the one-character App code to a display name; the codes are letters
                        ' plus the digits 0 and 1. A code not in the list leaves xApp empty, and
                        ' that row still goes into the grid with a blank platform cell.
                        Select Case mCstr(TReader("App"))
                            Case "H"
                                xApp = "IFoodMerchant"
                            Case "N"
                                xApp = "Neemo"
                            Case "A"
                                xApp = "Melrelio"
                            Case "C"
                                xApp = "ZENVAFEN"
                            Case "W"
                                xApp = "Wabiz"
                            Case "O"
                                xApp = "FoodCrowd"
                            Case "D"
                                xApp = "Delivery Direto"
                            Case "U"
                                xApp = "UberEats"
                            Case "R"
                                xApp = "UaiRango"
                            Case "M"
                                xApp = "Delivery Much"
                            Case "B"
                                xApp = "ByFood"
                            Case "Z"
                                xApp = "PediZap"
                            Case "T"
                                xApp = "AnotaAi"
                            Case "X"
                                xApp = "Rappi"
                            Case "Q"
                                xApp = "ELREBEX"
                            Case "L"
                                xApp = "PedZap"
                            Case "Y"
                                xApp = "Foody Delivery"
                            Case "F"
                                xApp = "AiqFome"
                            Case "G"
                                xApp = "PedeAgora"
                            Case "E"
                                xApp = "OiMenu"
                            Case "K"
                                xApp = "GloriaFood"
                            Case "J"
                                xApp = "Meu Cardapio"
                            Case "S"
                                xApp = "Americanas"
                            Case "V"
                                xApp = "Goomer"
                            Case "0"
                                xApp = "JimiRobo"
                            Case "1"
                                xApp = "CardapioWeb"
                        End Select

                        ' Situacao picks each row's status text, its second status cell and its
                        ' back color, tested in this order. A code that matches none of the
                        ' branches adds no row at all. For T, P, E, F, D and A, TipoLcto then sets
                        ' the fifteenth value to "T" when it is T, and to "E" for anything else.
                        If mCstr(TReader("Situacao")) = "T" Or mCstr(TReader("Situacao")) = "P" Then
                            If mCstr(TReader("TipoLcto")) = "T" Then
                                ' Every row array has 16 values in the grid's column order: check
                                ' box (False), platform name, status text, IdEntrega, second
                                ' status, NomeToken, a blank, "OK", NumEntrega, DataEfetivacao,
                                ' IdDelivery, MOTIVO, code cell, pickup check, T/E flag and the
                                ' raw JSon. The code cell shows the manual-integration label when
                                ' IntegracaoManual is "S" and the Code column otherwise; the
                                ' pickup check is True only for "S".
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Integrada", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "T", mCstr(TReader("JSon"))})
                            Else
                                ' Worked case: Situacao "P" with TipoLcto "X" lands here, giving
                                ' "Integrada", flag "E" and a white background.
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Integrada", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "E", mCstr(TReader("JSon"))})
                            End If
                            ' Integrated rows get a white background; each later branch colors its
                            ' row the same way, indexing the row just added with its own color.
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.White
                        ElseIf mCstr(TReader("Situacao")) = "C" Then
                            ' Cancelled, rejected, logistics and logistics-cancelled rows (C, R,
                            ' L, X) carry a single space as the flag whatever TipoLcto is. C and X
                            ' put "Cancelado" in the second status cell, and R puts "Rejeitada",
                            ' where the other states put "OK".
                            DataGridView1.Rows.Add(New Object() {False, xApp, "Cancelada", mCint(TReader("IdEntrega"), 0), "Cancelado", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                 mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                 IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                 IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), " ", mCstr(TReader("JSon"))})
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        ElseIf mCstr(TReader("Situacao")) = "E" Then
                            If mCstr(TReader("TipoLcto")) = "T" Then
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Expedida", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "T", mCstr(TReader("JSon"))})
                            Else
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Expedida", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "E", mCstr(TReader("JSon"))})
                            End If
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Lime
                        ElseIf mCstr(TReader("Situacao")) = "F" Then
                            If mCstr(TReader("TipoLcto")) = "T" Then
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Finalizada", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "T", mCstr(TReader("JSon"))})
                            Else
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Finalizada", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "E", mCstr(TReader("JSon"))})
                            End If
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Yellow
                        ElseIf mCstr(TReader("Situacao")) = "R" Then
                            DataGridView1.Rows.Add(New Object() {False, xApp, "Rejeitada", mCint(TReader("IdEntrega"), 0), "Rejeitada", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                 mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                 IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                 IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), " ", mCstr(TReader("JSon"))})
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                        ElseIf mCstr(TReader("Situacao")) = "L" Then
                            DataGridView1.Rows.Add(New Object() {False, xApp, "Logistica", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                 mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                 IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                 IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), " ", mCstr(TReader("JSon"))})
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Aquamarine
                        ElseIf mCstr(TReader("Situacao")) = "X" Then
                            DataGridView1.Rows.Add(New Object() {False, xApp, "Canc. Logistica", mCint(TReader("IdEntrega"), 0), "Cancelado", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                 mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                 IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                 IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), " ", mCstr(TReader("JSon"))})
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Beige
                        ElseIf mCstr(TReader("Situacao")) = "D" Then
                            If mCstr(TReader("TipoLcto")) = "T" Then
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Confirmada", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "T", mCstr(TReader("JSon"))})
                            Else
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Confirmada", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "E", mCstr(TReader("JSon"))})
                            End If
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Blue
                        ElseIf mCstr(TReader("Situacao")) = "A" Then
                            If mCstr(TReader("TipoLcto")) = "T" Then
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Transferida", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "T", mCstr(TReader("JSon"))})
                            Else
                                DataGridView1.Rows.Add(New Object() {False, xApp, "Transferida", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                     mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")),
                                                                     IIf(mCstr(TReader("IntegracaoManual")) = "S", "Integração Manual", mCstr(TReader("Code"))),
                                                                     IIf(mCstr(TReader("RETIRARBALCAO")) = "S", True, False), "E", mCstr(TReader("JSon"))})
                            End If
                            ' Confirmed (D) and transferred (A) rows share the same blue, so only
                            ' the status text tells them apart.
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Blue
                        ElseIf mCstr(TReader("Situacao")) = "N" Then
                            ' Negotiation rows skip the joined columns: the code cell and the JSon
                            ' cell are empty, the pickup check is False, and the flag is always
                            ' "T".
                            DataGridView1.Rows.Add(New Object() {False, xApp, "Negociação", mCint(TReader("IdEntrega"), 0), "OK", mCstr(TReader("NomeToken")), " ", "OK", mCint(TReader("NumEntrega"), 0),
                                                                 mCdate(TReader("DataEfetivacao")), mCstr(TReader("IdDelivery")), mCstr(TReader("MOTIVO")), "", False, "T", ""})
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Violet
                        End If
                    Loop
                End If
            End Using
            ' Rows.Count includes rows left from earlier calls, so this also runs when the query
            ' returned nothing but the grid already had rows.
            If DataGridView1.Rows.Count > 0 Then
                ' Putting the current cell on column 0 of the last row makes that row CurrentRow.
                ' Refresh repaints the form before ExibeEntrega receives that row's index.
                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                Refresh()
                ExibeEntrega(DataGridView1.CurrentRow.Index)
            End If
        Catch ex As Exception
            ' Timer2 is on only while the modal message box is open, and it is off once the box
            ' closes, whatever its state was before the error.
            Timer2.Enabled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Timer2.Enabled = False
        Finally
            ' Closing here runs on success and after an exception alike. The Catch shows the
            ' exception to the user; the rows added before the failure stay in the grid and the
            ' caller gets no error.
            TCom.Connection.Close()
        End Try

    End Function

End Class
