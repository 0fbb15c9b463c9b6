''' <summary>
''' The Meu Cardapio token request; Form1 builds the body by hand and only creates this.
''' </summary>
Public Class EnvioReqToken
End Class
