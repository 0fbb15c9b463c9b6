' Stand-in for Windows Management Instrumentation (WMI), which Mono does not have. It is compiled
' into the program, so GetObject("winmgmts:...") (Module1.8.vb, EnderecoMac) gets this service
' instead of a COM object. ExecQuery answers the one query the program sends, the network adapters
' of Win32_NetworkAdapterConfiguration that are up, with this machine's real MAC addresses.
Imports System.Net.NetworkInformation

Public Module Wmi

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.ToLower.StartsWith("winmgmts:") Then Return New ServicoWmi
        Return Interaction.GetObject(PathName, [Class])
    End Function

    Public Class ServicoWmi
        Public Function ExecQuery(Consulta As String) As List(Of AdaptadorWmi)
            Return (From N In NetworkInterface.GetAllNetworkInterfaces
                    Where N.OperationalStatus = OperationalStatus.Up And N.GetPhysicalAddress.GetAddressBytes.Length = 6
                    Select New AdaptadorWmi With {.MacAddress = String.Join(":", N.GetPhysicalAddress.GetAddressBytes.Select(Function(B) B.ToString("X2")))}).ToList
        End Function
    End Class

    Public Class AdaptadorWmi
        Public Property MacAddress As String
    End Class

End Module
