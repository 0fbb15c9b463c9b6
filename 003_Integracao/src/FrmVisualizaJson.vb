''' <summary>
''' Set Json before showing the form, because the Load handler copies it once, converted through
''' mCstr, into TextBox1.
''' </summary>
Public Class FrmVisualizaJson
    Public Property Json As Object

    Private Sub FrmVisualizaJson_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox1.Text = mCstr(Json)
    End Sub
End Class
