' Lets the operator search deliveries by date range and text filters, look up one delivery through
' IFood, and set the integration polling interval. The interval comes from the Config table in SQL
' Server and is divided by the number of stores. It reads shared values defined elsewhere in the
' form: FonteDeIntegracao, ConexaoTaltatix, UtilizaUaiRango and UtilizaOimenu.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Management
Imports System.IO.Ports

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button4_Click(sender As Object, e As EventArgs)
        Process.Start("http://www.fornecedor.example")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        DataGridView1.Rows.Clear()
        ' A start date with no digits becomes today's short date, and an empty end date copies the
        ' start, so the default search covers one day.
        If RetornaSomenteNumero(TxData1.Text).Length = 0 Then
            TxData1.Text = Now.ToShortDateString
        End If
        If RetornaSomenteNumero(TxData2.Text).Length = 0 Then
            TxData2.Text = TxData1.Text
        End If
        ' The else branch is reached only when a box holds nothing but spaces, and Timer2 runs
        ' only while the modal message is open.
        If TxData1.Text.Trim().Length > 0 And TxData2.Text.Trim().Length > 0 Then
            ' A delivery number with no digits becomes 0 through mCint, and underscores are
            ' stripped from the id and name filters.
            BuscaListaEntregas(TxData1.Text, TxData2.Text, mCint(RetornaSomenteNumero(TxNumeroEntrega.Text), 0), _
               RetornaLetrasNumeroCaracteres(TxIdDelivery.Text).Replace("_", "") _
              , RetornaLetrasNumeroCaracteres(TxNome.Text).Replace("_", ""))
            Exit Sub
        Else
            Timer2.Enabled = True
            MsgBox("Favor Informar Periodo", MsgBoxStyle.Critical)
            Timer2.Enabled = False
        End If
    End Sub

    Public Function BuscaEntrega(XIdDelivery As String) As IFood
        Dim FoodDelivery As IFood
        ' A blank or whitespace id skips the API call and returns Nothing.
        If XIdDelivery.Trim.Length > 0 Then
            Dim API = New IFood
            FoodDelivery = API.RetornaIFood("", XIdDelivery, "", "", "")
        End If
        Return FoodDelivery
    End Function


    Public Function BuscaTempoPooling()
        Dim Cmd As SqlCommand = New SqlCommand
        Try
            ' The store count is the number of characters left in FonteDeIntegracao after
            ' filtering; with zero, Timer1 keeps its current interval.
            Dim NumeroLojas As Integer = RetornaSomenteNumeroLetra(FonteDeIntegracao).Length
            If NumeroLojas > 0 Then

                Cmd.CommandText = "Select TempoPoolingIntegracao From Config"
                Cmd.Connection = New SqlConnection(ConexaoTaltatix)
                Cmd.Connection.Open()
                Using reader As SqlDataReader = Cmd.ExecuteReader
                    If reader.HasRows Then

                        reader.Read()

                        ' The configured 20, 30 or 45 picks a base of that many seconds, doubled
                        ' to 60 s and raised to 50 s or 90 s under UaiRango; any other value acts
                        ' as 30. Example: 30 with 3 stores gives 30000 / 3 = 10000 ms.
                        If mCint(reader(0), 0) = 30 Then
                            If UtilizaUaiRango Then
                                Timer1.Interval = 60000 / (NumeroLojas)
                            Else
                                Timer1.Interval = 30000 / (NumeroLojas)
                            End If
                            ' With Oimenu and exactly one store, 15000 ms replaces the computed
                            ' value.
                            If UtilizaOimenu And NumeroLojas = 1 Then
                                Timer1.Interval = 15000
                            End If
                        ElseIf mCint(reader(0), 0) = 20 Then
                            If UtilizaUaiRango Then
                                Timer1.Interval = 50000 / (NumeroLojas)
                            Else
                                Timer1.Interval = 20000 / (NumeroLojas)
                            End If
                            If UtilizaOimenu And NumeroLojas = 1 Then
                                Timer1.Interval = 15000
                            End If
                        ElseIf mCint(reader(0), 0) = 45 Then
                            If UtilizaUaiRango Then
                                Timer1.Interval = 90000 / (NumeroLojas)
                            Else
                                Timer1.Interval = 45000 / (NumeroLojas)
                            End If
                            If UtilizaOimenu And NumeroLojas = 1 Then
                                Timer1.Interval = 15000
                            End If
                        Else
                            If UtilizaUaiRango Then
                                Timer1.Interval = 60000 / (NumeroLojas)
                            Else
                                Timer1.Interval = 30000 / (NumeroLojas)
                            End If
                            If UtilizaOimenu And NumeroLojas = 1 Then
                                Timer1.Interval = 15000
                            End If

                        End If

                    End If

                    reader.Close()
                End Using
            End If
        Catch ex As Exception

        Finally
            ' The connection is Nothing when the store count was zero, hence the check; any query
            ' error is swallowed above.
            If Cmd.Connection IsNot Nothing Then
                Cmd.Connection.Close()
            End If
        End Try

    End Function

End Class
