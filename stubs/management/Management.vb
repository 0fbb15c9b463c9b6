' Stand-in for System.Management (Windows Management Instrumentation), which Mono leaves
' unimplemented. It answers the one class the program asks for, Win32_NetworkAdapterConfiguration,
' with this machine's own network interfaces: MacAddress, IPEnabled, Description and IPAddress.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace System.Management

    Public Class ManagementClass
        Private ReadOnly Caminho As String

        Public Sub New(path As String)
            Caminho = path
        End Sub

        Public Function GetInstances() As List(Of ManagementBaseObject)
            ' Only this WMI class is answered; any other path throws NotSupportedException,
            ' whereas System.Management would run the query.
            If Not Caminho.Equals("Win32_NetworkAdapterConfiguration", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Classe WMI não disponível: " & Caminho)
            End If
            Dim Instancias As New List(Of ManagementBaseObject)
            For Each Interface_ In NetworkInterface.GetAllNetworkInterfaces
                Dim Mac = Interface_.GetPhysicalAddress.GetAddressBytes
                If Interface_.NetworkInterfaceType = NetworkInterfaceType.Loopback Or Mac.Length <> 6 Then Continue For
                Dim IPv4 = Interface_.GetIPProperties.UnicastAddresses.Select(Function(E) E.Address).
                    FirstOrDefault(Function(E) E.AddressFamily = AddressFamily.InterNetwork)
                Dim Instancia As New ManagementBaseObject
                Instancia.Propriedades("MacAddress") = String.Join(":", Mac.Select(Function(B) B.ToString("X2")))
                Instancia.Propriedades("IPEnabled") = Interface_.OperationalStatus = OperationalStatus.Up And IPv4 IsNot Nothing
                Instancia.Propriedades("Description") = Interface_.Description
                Instancia.Propriedades("IPAddress") = If(IPv4 Is Nothing, Nothing, New String() {IPv4.ToString})
                Instancias.Add(Instancia)
            Next
            Return Instancias
        End Function
    End Class

    Public Class ManagementBaseObject
        Friend ReadOnly Propriedades As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                ' An unknown property name throws KeyNotFoundException here; System.Management
                ' raises ManagementException.
                Return Propriedades(propertyName)
            End Get
        End Property
    End Class

End Namespace
