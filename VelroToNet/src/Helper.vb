Imports System.Net.NetworkInformation

''' <summary>Local network adapters and their IPv4 addresses.</summary>
Public NotInheritable Class Helper
    Private Sub New()
    End Sub

    ''' <summary>Working, non-loopback adapters that have an IPv4 address: adapter name → first IPv4 address.</summary>
    Public Shared Function GetAvailableNetworkAdapters() As Dictionary(Of String, IPAddress)
        Dim result As New Dictionary(Of String, IPAddress)
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If adapter.NetworkInterfaceType = NetworkInterfaceType.Loopback OrElse adapter.OperationalStatus <> OperationalStatus.Up Then Continue For
            Dim address As IPAddress = FirstIp4(adapter)
            If address IsNot Nothing AndAlso Not result.ContainsKey(adapter.Name) Then result.Add(adapter.Name, address)
        Next
        Return result
    End Function

    ''' <summary>The first IPv4 address of the adapter with this connection name, or Nothing.</summary>
    Public Shared Function LookupLocalIp4(connectionName As String) As IPAddress
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If String.Equals(adapter.Name, connectionName, StringComparison.OrdinalIgnoreCase) Then Return FirstIp4(adapter)
        Next
        Return Nothing
    End Function

    Private Shared Function FirstIp4(adapter As NetworkInterface) As IPAddress
        Return adapter.GetIPProperties().UnicastAddresses.Select(Function(u) u.Address).FirstOrDefault(Function(a) a.AddressFamily = AddressFamily.InterNetwork)
    End Function
End Class
