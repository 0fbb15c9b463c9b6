' Stand-in for Windows Management Instrumentation (WMI) through its "winmgmts:" moniker, which
' Mono's GetObject cannot bind. It is compiled into the program, so GetObject("winmgmts:...")
' (Module1.Senhas.vb, EnderecoMac) gets this service instead of a COM object. ExecQuery answers the one
' query the program sends, the adapters of Win32_NetworkAdapterConfiguration with IPEnabled, from
' the System.Management stand-in (stubs/management), which reads this machine's interfaces.
Public Module Wmi

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.ToLower.StartsWith("winmgmts:") Then Return New ServicoWmi
        Return Interaction.GetObject(PathName, [Class])
    End Function

    Public Class ServicoWmi
        Public Function ExecQuery(Consulta As String) As List(Of AdaptadorWmi)
            Return (From A In New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration").GetInstances
                    Where CBool(A("IPEnabled"))
                    Select New AdaptadorWmi With {.MacAddress = CStr(A("MacAddress"))}).ToList
        End Function
    End Class

    Public Class AdaptadorWmi
        Public Property MacAddress As String
    End Class

End Module
