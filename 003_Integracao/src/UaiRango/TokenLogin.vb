Namespace UaiRango
Public Class TokenLogin
    ''' <summary>
    ''' Stays Nothing if the login response has no token key.
    ''' </summary>
    Public Property token As String
End Class
End Namespace
