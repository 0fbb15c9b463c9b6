' Declares the main window's fields: references to its menus, buttons, grids, masked date and text
' boxes, and a timer, plus a few values that code holding the form can read and set.
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Net.Mail


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts at 0, the Integer default, until something assigns it; being Public, any caller
    ''' holding the form can read or change it.
    ''' </summary>
    Public RetFrmExibePedido As Integer

    ''' <summary>
    ''' Shared, so a single value serves every Form1 instance; it holds DateTime.MinValue until
    ''' assigned.
    ''' </summary>
    Public Shared DataInicialImportacaoDePedidos As DateTime

    ''' <summary>
    ''' Nothing until assigned; once created and handed to web requests, a CookieContainer carries
    ''' cookies from one request to the next.
    ''' </summary>
    Private _CookieJar As CookieContainer

    ''' <summary>
    ''' Lets designer-created components be disposed together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses; assigning a new object to one of
    ''' these fields moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ConfiguraçãoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PastasToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    ''' <summary>
    ''' Fully qualified because System.Threading is also imported, where a bare Timer would be
    ''' ambiguous; this timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Button3 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Button5 As Button
    Friend WithEvents ZENVAFENToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NeemoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents DataNeemo As MaskedTextBox
    Friend WithEvents HoraNeemo As MaskedTextBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents MelrelioToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WabizToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OiMenuToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeliveryDiretoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ValvonexToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DataGridProd As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TxNomeCliente As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxEnderecoEntrega As TextBox
    Friend WithEvents TxNumEntrega As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxTotal As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TxFoneEntrega As TextBox
    Friend WithEvents Button8 As Button
    Friend WithEvents Button7 As Button
    Friend WithEvents Button6 As Button
    Friend WithEvents DataGridPgto As DataGridView
    Friend WithEvents Label11 As Label
    Friend WithEvents TxComplement As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents TxReference As TextBox
    Friend WithEvents Button9 As Button
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents TxNome As MaskedTextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents TxIdDelivery As MaskedTextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents TxNumeroEntrega As MaskedTextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents TxData2 As MaskedTextBox
    Friend WithEvents TxData1 As MaskedTextBox
    Friend WithEvents UberEatsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UaiRangoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label16 As Label
    Friend WithEvents DeliveryMuchToolStripMenuItem As ToolStripMenuItem


End Class
