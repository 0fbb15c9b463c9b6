' Holds a single active flag, which is False when unset.
Namespace UaiRango
Public Class StatusServico
    Public Property active As Boolean
End Class
End Namespace
