' Login extends TokenLogin, adding a success flag to the token string.
Namespace UaiRango
Public Class TokenLogin
    Public Property token As String
End Class

Public Class Login
    Inherits TokenLogin
    Public Property success As Boolean
End Class
End Namespace
