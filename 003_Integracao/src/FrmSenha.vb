''' <summary>
''' Copies the text typed in TxSenha into XFrmSenha when Button1 is clicked and closes; Button2 and
''' each Timer1 tick close without copying.
''' </summary>
Public Class FrmSenha
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        XFrmSenha = TxSenha.Text
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub TxSenha_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxSenha.KeyPress
        ' Enter only moves focus to Button1, so the text is stored when that button is activated.
        If (e.KeyChar) = vbCr Then
            Button1.Focus()
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Close()
    End Sub
End Class
