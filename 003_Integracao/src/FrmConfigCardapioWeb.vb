''' <summary>
''' Reuses the inherited configuration form to edit Config's TokenCardapioWeb column, labelled
''' Token.
''' </summary>
Public Class FrmConfigCardapioWeb
    Inherits FrmConfigELREBEX

    Public Sub New()
        Coluna = "TokenCardapioWeb"
        Label9.Text = "Token"
        Text = "FrmConfigCardapioWeb"
    End Sub
End Class
