''' <summary>
''' Holds an IndiceAgru text paired with an Obs text, with no logic.
''' </summary>
Public Class IndiceAgruObs
    Public Property IndiceAgru As String
    Public Property Obs As String
End Class
