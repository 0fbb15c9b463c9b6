Namespace DeliveryMuch
''' <summary>
''' The member name id is used as the JSON key, so renaming it changes the payload.
''' </summary>
Public Class CancelaLogistica

    'This is only used for serialization.
    'The VB.NET intellisense might
    ' provide an option that props up
    ' a bunch of auto refactor code, but
    ' that is for business rules only and
    ' not for data interchange (as we're
    ' doing here with JSON).

    Public Property id As String


End Class
End Namespace
