' Reads the device position once and returns its latitude and longitude as text, leaving both
' Nothing when no fix is known.
Imports System.Device.Location

Module GetLocalizacao

    Public Function GetLocationProperty() As Localizacao
        Dim Watcher = New GeoCoordinateWatcher()

        ' Allows a permission prompt and waits up to one second; the result is ignored, so failure
        ' just yields an unknown location.
        Watcher.TryStart(False, TimeSpan.FromMilliseconds(1000))

        Dim coord As GeoCoordinate = Watcher.Position.Location

        Watcher.Stop()
        Watcher.Dispose()

        Dim Localizacao As New Localizacao

        If Not coord.IsUnknown Then
            ' CStr formats with the current culture.
            Localizacao.Latitute = CStr(coord.Latitude)
            Localizacao.Longitude = CStr(coord.Longitude)

        End If

        Return Localizacao

    End Function

    Public Class Localizacao
        Public Property Latitute As String

        Public Property Longitude As String

    End Class

End Module
