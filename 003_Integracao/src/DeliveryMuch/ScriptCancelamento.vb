' Carries only a cancellation description text, with no other logic.
Namespace DeliveryMuch
Public Class ScriptCancelamento
    Public Property cancellation_description As String
End Class
End Namespace
