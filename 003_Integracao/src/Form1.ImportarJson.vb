' Handles a manual import of delivery orders from a file the operator picks, for the integration
' named in ComboBox1. The click first stops Timer1 and asks for a restricted password through
' FrmSenha. It compares the value left in XFrmSenha with RetornaSenhaSuperRestrita for the current
' CNPJ, and only a match goes on. Each case then opens a fresh OpenFileDialog in a folder under
' the startup path, checks the extension, reads the whole file into one string and hands it to
' that integration's ProcuraPedidosPendentes routine. Wabiz orders are deserialized and inserted
' right here instead, and FoodyDelivery works from the checked rows of DataGridView1 rather than a
' file.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Drawing.Printing
Imports System.IO
Imports System.IO.Ports
Imports System.Management
Imports Newtonsoft.Json
Imports System.Windows.Markup
Imports RestSharp
Imports System.Data.Common
Imports MySql.Data.MySqlClient
Imports System.Runtime
Imports System.Runtime.InteropServices.ComTypes
Imports System.Xml
Imports System.Xml.XPath
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports Newtonsoft.Json.Linq
Imports System.Management.Instrumentation

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole body sits in one Try, so an exception from any branch, including one raised by a
    ''' routine it calls, skips the rest of that branch and is shown as a plain message box holding
    ''' the exception text.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click

        Try

            ' Timer1 stays off for the whole import. The Finally block turns it back on for every
            ' way out, including the Exit Sub after a refused password and any exception.
            Timer1.Enabled = False

            ' XFrmSenha is cleared before the dialog opens, so a value left by an earlier prompt
            ' is not compared again if this prompt is closed without changing it.
            XFrmSenha = ""
            ' The password form is created, set up and shown modally in one With block. It
            ' displays the current CNPJ and starts its own timer, and ShowDialog blocks until the
            ' form closes, so the comparison below only runs once the operator has finished with
            ' it.
            With New FrmSenha
                .Timer1.Enabled = True
                .CNPJ.Text = CNPJ
                .CNPJ.Visible = True
                .Text = "Senha Super Restrita"
                .ShowDialog()
            End With

            ' The entered value must equal exactly what RetornaSenhaSuperRestrita returns for this
            ' CNPJ. Any other value shows the refusal and leaves before any dialog is opened or
            ' file is read.
            If XFrmSenha <> RetornaSenhaSuperRestrita(CNPJ) Then
                ' Timer2 is switched on only while the modal message is open and off again once
                ' the operator dismisses it. Every message box in this method follows the same on,
                ' show, off order.
                Timer2.Enabled = True
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                Timer2.Enabled = False
                Exit Sub
            End If

            ' A new dialog is built on each click, so the title, folder and filter set by a branch
            ' below start from defaults rather than from whatever the previous import left behind.
            OpenFileDialog1 = New OpenFileDialog()

            ' The trimmed ComboBox1 text picks the integration and must match a Case label
            ' exactly, inner spaces included; anything else, an empty selection among it, falls to
            ' Case Else. Some labels differ from their folder names, for example Delivery Direto
            ' opens the DeliveryDireto folder.
            Select Case ComboBox1.Text.Trim
                Case "IFoodMerchant"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    ' The dialog starts in a folder named after the integration beside the
                    ' executable. The operator can still browse anywhere, since afterwards only
                    ' the extension of the picked file is checked.
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\IFoodMerchant"
                    OpenFileDialog1.Filter = "*.Json|"
                    ' ShowReadOnly only adds the read-only check box to the dialog; the picked
                    ' file is opened for reading the same way whether or not it is ticked.
                    OpenFileDialog1.ShowReadOnly = True
                    ' Cancelling the dialog ends this branch quietly, with no message and no file
                    ' read.
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        ' FileInfo.Extension includes the leading dot, and ToUpper makes the test
                        ' accept .json in any letter case, so data.Json and data.JSON both pass.
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            ' ReadToEnd loads the whole file into one string. StreamReader honours
                            ' a byte-order mark if present and otherwise decodes the bytes as
                            ' UTF-8.
                            FLinhaTxt = Fleitura.ReadToEnd
                            ' The reader is closed right after reading, so the file is released
                            ' before the import routine is called.
                            Fleitura.Close()
                            ' This is the only file branch that trims before testing the length,
                            ' so here a file holding nothing but spaces or line breaks is dropped
                            ' with no message.
                            If FLinhaTxt.Trim.Length > 0 Then
                                ' The raw file text is handed over unchanged as the single
                                ' argument.
                                ProcuraPedidosPendentesIFoodMerchant(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            ' A wrong extension is reported and the file is never opened.
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' ZENVAFEN repeats the dialog, extension test and whole-file read of the first
                ' branch, only with its own folder.
                Case "ZENVAFEN"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\ZENVAFEN"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            ' The length here is not trimmed, so a whitespace-only file still
                            ' reaches ProcuraPedidosPendentesZENVAFEN. Every later file branch follows
                            ' the same rule.
                            If FLinhaTxt.Length > 0 Then
                                ' ZENVAFEN is the only file branch that passes a second argument, True,
                                ' to its routine.
                                ProcuraPedidosPendentesZENVAFEN(FLinhaTxt, True)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' Melrelio follows the generic pattern: JSON only, whole file read, untrimmed
                ' length test, and the text passed as the only argument.
                Case "Melrelio"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Melrelio"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesMelrelio(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' Delivery Direto needs two conditions: the picked file's name must start with
                ' PedSimplificado, and a file of that name must exist in the DeliveryDireto folder
                ' under the startup path. Both texts are then passed together.
                Case "Delivery Direto"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\DeliveryDireto"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        ' FLinhaTxt2 receives the text read from the path built inside the
                        ' DeliveryDireto folder, kept apart from FLinhaTxt, which holds the picked
                        ' file.
                        Dim FLinhaTxt2 As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            ' Mid from position 1 with length 15 takes the first 15 characters,
                            ' the length of PedSimplificado, and Mid from position 16 takes the
                            ' rest of the name. For a picked file named PedSimplificado123.json
                            ' the rest is 123.json, so the path tested is
                            ' DeliveryDireto\PedSimplificado123.json under the startup path. That
                            ' is the same name as the file picked.
                            If Mid(Arquivo.Name, 1, 15) = "PedSimplificado" And File.Exists(Application.StartupPath & "\DeliveryDireto\PedSimplificado" & Mid(Arquivo.Name, 16)) Then
                                Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                                FLinhaTxt = ""
                                FLinhaTxt = Fleitura.ReadToEnd
                                Fleitura.Close()
                                If FLinhaTxt.Length > 0 Then
                                    ' The second read uses the path built from the name, not
                                    ' OpenFileDialog1.FileName. Its content therefore always comes
                                    ' from the DeliveryDireto folder under the startup path,
                                    ' whichever folder the operator browsed to.
                                    Dim Fleitura2 As StreamReader = New System.IO.StreamReader(Application.StartupPath & "\DeliveryDireto\PedSimplificado" & Mid(Arquivo.Name, 16))
                                    FLinhaTxt2 = ""
                                    FLinhaTxt2 = Fleitura2.ReadToEnd
                                    Fleitura2.Close()
                                    If FLinhaTxt2.Length > 0 Then
                                        ' Both strings are non-empty at this point. The picked
                                        ' file's text goes first and the folder file's text
                                        ' second.
                                        ProcuraPedidosPendentesDeliveryDireto(FLinhaTxt, FLinhaTxt2)
                                    Else
                                        ' Reached when the folder file reads as empty, even though
                                        ' the picked file had content.
                                        Timer2.Enabled = True
                                        MsgBox("Arquivo Completo Incorreto", MsgBoxStyle.Critical)
                                        Timer2.Enabled = False
                                    End If
                                Else
                                    ' Unlike the generic branches, an empty picked file is
                                    ' reported here instead of being skipped in silence.
                                    Timer2.Enabled = True
                                    MsgBox("Arquivo Simplificado Incorreto", MsgBoxStyle.Critical)
                                    Timer2.Enabled = False
                                End If
                            Else
                                ' The combined test above failed, so this works out why. A wrong
                                ' prefix is reported first; otherwise the missing folder file is
                                ' checked.
                                If Mid(Arquivo.Name, 1, 15) <> "PedSimplificado" Then
                                    Timer2.Enabled = True
                                    MsgBox("O Arquivo deve Iniciar com PedSimplificado", MsgBoxStyle.Critical)
                                    Timer2.Enabled = False
                                Else
                                    If Not File.Exists(Application.StartupPath & "\DeliveryDireto\PedSimplificado" & Mid(Arquivo.Name, 16)) Then
                                        Timer2.Enabled = True
                                        ' The message shows the full path that was expected, so
                                        ' the operator can see which file is absent from the
                                        ' DeliveryDireto folder.
                                        MsgBox("O Arquivo " & Application.StartupPath & "\DeliveryDireto\PedSimplificado" & Mid(Arquivo.Name, 16) & " Não Existe", MsgBoxStyle.Critical)
                                        Timer2.Enabled = False
                                    Else
                                        Timer2.Enabled = True
                                        MsgBox("Algum Erro Foi Detectado", MsgBoxStyle.Critical)
                                        Timer2.Enabled = False
                                    End If
                                End If
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' Neemo, like Melrelio, is the generic pattern with its own folder and routine.
                Case "Neemo"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Neemo"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesNeemo(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' Wabiz is the only file branch that parses and stores orders inside this method
                ' instead of handing the text to a routine.
                Case "Wabiz"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Wabiz"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                Dim ListPedidos As New List(Of Wabiz.Pedido)
                                ' The file must hold a JSON array of Wabiz.Pedido, and the list
                                ' created on the line above is replaced by the deserialized one.
                                ' Malformed JSON throws to the Catch, while a file containing the
                                ' literal null yields Nothing, which the next test catches.
                                ListPedidos = JsonConvert.DeserializeObject(Of List(Of Wabiz.Pedido))(FLinhaTxt)
                                ' Nothing and an empty array both skip the loop without any
                                ' message.
                                If Not ListPedidos Is Nothing Then
                                    If ListPedidos.Count > 0 Then
                                        ' Orders are handled one at a time. An exception on one
                                        ' order ends the loop at the Catch, and orders already
                                        ' inserted keep their grid rows.
                                        For Each itens As Wabiz.Pedido In ListPedidos
                                            ' An order is imported only when its status is the
                                            ' string 1 and at least one of document, email, phone
                                            ' number or name has length above zero after mCstr.
                                            ' Orders with any other status are passed over with no
                                            ' message.
                                            If itens.status = "1" And (mCstr(itens.customer.document).Length > 0 Or mCstr(itens.customer.email).Length > 0 Or mCstr(itens.customer.phoneNumber).Length > 0 Or mCstr(itens.customer.name).Length > 0) Then
                                                ' obj1 and obj2 are created new for each order, so
                                                ' nothing from the previous order carries over when
                                                ' RetornaEntregaWabiz is given them together with
                                                ' the current order.
                                                Dim obj1 As New Entrega
                                                Dim obj2 As New List(Of MovEntra)
                                                Dim wbz As New Wabiz.Funcoes
                                                wbz.RetornaEntregaWabiz(itens, obj1, obj2)
                                                ' XCODIGO starts at 0 for each order. A grid row is
                                                ' added only when it is above 0 after InsereEntrega,
                                                ' so an order for which the call leaves it at 0 gets
                                                ' no row and no message.
                                                Dim XCODIGO As Long = 0
                                                Dim FILIAL As Long = 0
                                                ' InsereEntrega is called on obj1 with obj1 itself
                                                ' as its first argument, then XCODIGO, the item list
                                                ' and a fixed run of flags. Its return value is kept
                                                ' as FILIAL and shown in column 3 of the new row.
                                                FILIAL = obj1.InsereEntrega(obj1, XCODIGO, obj2, True, False, False, False, False, Nothing, True, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                If XCODIGO > 0 Then
                                                    ' The row fills the grid columns in order. Column 0
                                                    ' is an unchecked box, then source Wabiz, status
                                                    ' Integrada, FILIAL in column 3, XCODIGO in column
                                                    ' 8, and the current date and time. After those come
                                                    ' the Wabiz order number, the manual import label, a
                                                    ' tick set when RETIRARBALCAO equals S, and E last.
                                                    DataGridView1.Rows.Add(False, "Wabiz", "Integrada", FILIAL, "OK", " ", " ", "OK", XCODIGO, Now.ToShortDateString & " " & Now.ToShortTimeString, itens.orderNumber, " ", "Integração Manual", IIf(obj1.RETIRARBALCAO = "S", True, False), "E")
                                                    ' Moving CurrentCell to the last row makes that row
                                                    ' current, so the index passed to ExibeEntrega is
                                                    ' the row just added.
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count() - 1).Cells(0)
                                                    ' Refresh repaints the form first, so the new row is
                                                    ' on screen before ExibeEntrega runs.
                                                    Refresh()
                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                End If
                                            End If
                                        Next itens
                                    End If
                                End If
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' UberEats passes the file text as the third argument, after two False flags.
                Case "UberEats"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\UberEats"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesUberEats(False, False, FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' UaiRango is the generic pattern: JSON only, whole text to its routine, empty
                ' file ignored.
                Case "UaiRango"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\UaiRango"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesUaiRango(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' The label Delivery Much has a space, but the folder DeliveryMuch does not.
                Case "Delivery Much"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\DeliveryMuch"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesDeliveryMuch(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                Case "ByFood"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\ByFood"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ' ByFood calls ProcuraPedidosPendentesByFood with True then False
                                ' ahead of the text. PedeAgora below reuses the same routine with
                                ' the two flags reversed.
                                ProcuraPedidosPendentesByFood(True, False, FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' PediZap is a separate case from PedZap further down, with its own folder and
                ' routine, so the combo text must carry the exact spelling.
                Case "PediZap"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\PediZap"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesPediZap(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' AnotaAi is the generic pattern with its own folder and routine.
                Case "AnotaAi"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\AnotaAi"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesAnotaAi(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' Rappi is the generic pattern with its own folder and routine.
                Case "Rappi"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Rappi"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesRappi(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' ELREBEX is the one case whose dialog filter names XML instead of JSON.
                Case "ELREBEX"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\ELREBEX"
                    OpenFileDialog1.Filter = "*.XML|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        ' ELREBEX accepts both .XML and .TXT. The message below names only XML, but
                        ' a .txt file is read and processed the same way.
                        If Arquivo.Extension.ToUpper = ".XML" Or Arquivo.Extension.ToUpper = ".TXT" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ' The XML or text content is passed raw, just as the JSON branches
                                ' pass theirs.
                                ProcuraPedidosPendentesELREBEX(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos XML são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' PedZap uses its own PedZap folder and ProcuraPedidosPendentesPedZap routine,
                ' distinct from the PediZap case above.
                Case "PedZap"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\PedZap"
                    OpenFileDialog1.Filter = "*.JSON|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesPedZap(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSON são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' AiqFome is the generic pattern; its filter and message spell JSON in capitals,
                ' with the same effect.
                Case "AiqFome"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\AiqFome"
                    OpenFileDialog1.Filter = "*.JSON|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesAiqFome(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSON são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                Case "PedeAgora"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\PedeAgora"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ' PedeAgora has no routine of its own here. It goes through
                                ' ProcuraPedidosPendentesByFood with False then True, the reverse
                                ' of the ByFood case, and reads from its own PedeAgora folder.
                                ProcuraPedidosPendentesByFood(False, True, FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' OiMenu is the generic pattern with its own folder and routine.
                Case "OiMenu"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\OiMenu"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesOiMenu(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' GloriaFood is the generic pattern with its own folder and routine.
                Case "GloriaFood"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\GloriaFood"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesGloriaFood(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' The label Meu Cardapio has a space, but the folder MeuCardapio does not.
                Case "Meu Cardapio"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\MeuCardapio"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesMeuCardapio(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' Americanas is the generic pattern with its own folder and routine.
                Case "Americanas"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Americanas"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesAmericanas(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' FoodyDelivery opens no dialog and reads no file. It works only from rows already
                ' in DataGridView1.
                Case "FoodyDelivery"
                    For Row1 As Integer = 0 To DataGridView1.Rows.Count - 1
                        ' A row qualifies when its box in column 0 is ticked and its status in
                        ' column 2, compared in upper case, is neither CANCELADA nor REJEITADA.
                        ' Each qualifying row triggers one call, in grid order.
                        If DataGridView1.Rows(Row1).Cells(0).Value And
                        DataGridView1.Rows(Row1).Cells(2).Value.ToString.ToUpper <> "CANCELADA" And
                        DataGridView1.Rows(Row1).Cells(2).Value.ToString.ToUpper <> "REJEITADA" Then
                            ' Column 3 goes through mCint with 0 as the second argument. On rows
                            ' added by the Wabiz case, that column holds the FILIAL value returned
                            ' by InsereEntrega.
                            ProcuraPedidosPendentesFoodyDelivery(mCint(DataGridView1.Rows(Row1).Cells(3).Value.ToString, 0))
                        End If
                    Next Row1

                ' Goomer is the generic pattern with its own folder and routine.
                Case "Goomer"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\Goomer"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesGoomer(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                ' CardapioWeb is the last file case and follows the same generic pattern.
                Case "CardapioWeb"
                    OpenFileDialog1.Title = "Selecionar Arquivo"
                    OpenFileDialog1.InitialDirectory = Application.StartupPath & "\CardapioWeb"
                    OpenFileDialog1.Filter = "*.Json|"
                    OpenFileDialog1.ShowReadOnly = True
                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        Dim Fleitura As StreamReader
                        Dim FLinhaTxt As String
                        Dim Arquivo As System.IO.FileInfo = New System.IO.FileInfo(OpenFileDialog1.FileName)
                        If Arquivo.Extension.ToUpper = ".JSON" Then
                            Fleitura = New System.IO.StreamReader(OpenFileDialog1.FileName)
                            FLinhaTxt = ""
                            FLinhaTxt = Fleitura.ReadToEnd
                            Fleitura.Close()
                            If FLinhaTxt.Length > 0 Then
                                ProcuraPedidosPendentesCardapioWeb(FLinhaTxt)
                            End If
                        Else
                            Timer2.Enabled = True
                            MsgBox("Somente Arquivos JSon são Suportados", MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If

                Case Else
                    ' Any combo text not matched above ends here with a message, and no dialog is
                    ' shown.
                    Timer2.Enabled = True
                    MsgBox("Formato Não Reconhecido", MsgBoxStyle.Critical)
                    Timer2.Enabled = False

            End Select

        Catch ex As Exception
            Timer2.Enabled = True
            ' The exception text is shown as is, with the same Timer2 pattern as the other
            ' messages. Nothing is retried, and rows already added stay in the grid.
            MsgBox(ex.Message)
            Timer2.Enabled = False
        Finally
            ' Runs on every way out of the Try, so the Timer1 stopped at the start is always
            ' restarted, even after the refused-password Exit Sub.
            Timer1.Enabled = True
        End Try

    End Sub

End Class
