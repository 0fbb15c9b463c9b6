''' <summary>
''' Holds settable Contador, PrecoMaior and CobrarPrecoDaMaior values, starting at 0, 0 and False.
''' </summary>
Public Class CobrarPrecoDaMaior
    Property Contador As Integer = 0
    Property PrecoMaior As Double = 0
    Property CobrarPrecoDaMaior As Boolean = False
End Class
