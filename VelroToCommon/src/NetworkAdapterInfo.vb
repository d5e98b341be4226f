Imports System.Net.NetworkInformation

''' <summary>Information about this machine's network adapters.</summary>
Public NotInheritable Class NetworkAdapterInfo
    Private Sub New()
    End Sub

    ''' <summary>The name of the first working adapter that is not a loopback, or "" when there is none.</summary>
    Public Shared Function GetFirstAdapterName() As String
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso adapter.OperationalStatus = OperationalStatus.Up Then Return adapter.Name
        Next
        Return ""
    End Function
End Class
