' Subscribes the form to its own Invalidated event through a handler that does nothing.
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated
    End Sub
End Class
