''' <summary>
''' Accepts handset TCP connections and moves each handset between the configured dictionary
''' (awaiting connection) and the connected dictionary, so a handset is in only one of them at a
''' time.
''' </summary>
Public Class vSetListener
    Private LogInfo As New VelroTo.Common.SwitchLog("Vset", "Vset", TraceLevel.Info, VelroTo.Common.Log.Instance)

    Public IPAddressOfServer As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Core.Globals.SettingsInifile, "xscreen", "address", "")
    Friend listOfClientsConnected As Dictionary(Of String, vSetClient)
    'once connected we move it to the listOfClientsConnected from the listOfClientsConfigured
    Private listOfClientsConfigured As Dictionary(Of String, vSetClient)

    Private WithEvents Server As Core.TcpServer
    Public Sub New()
        listOfClientsConnected = New Dictionary(Of String, vSetClient)()
        listOfClientsConfigured = New Dictionary(Of String, vSetClient)()

        LogInfo.WriteLine("Initialising listener")

        listOfClientsConnected = New Dictionary(Of String, vSetClient)()
        ' Handsets must connect on fixed port 20518.
        Server = New Core.TcpServer(VelroTo.VX.VxTcpClient.VX_SERVER_PORT)
        LogInfo.WriteLine("Listener open 20518")
    End Sub

    Protected Sub OnVSetConnected(ByVal sender As Object, ByVal e As Core.TcpClientConnectedEventArgs) Handles Server.ClientConnected
        ' Handsets are matched by remote IP address only; the remote port is ignored.
        Dim IPAddress As String = CType(e.Client.Client.RemoteEndPoint, System.Net.IPEndPoint).Address.ToString()

        ' Connections from addresses that are not configured are ignored here and are neither
        ' logged nor tracked.
        If listOfClientsConfigured.ContainsKey(IPAddress) Then
            'client is in list of clients that can be connected
            'add to list of connected and remove from list of to be connected
            Dim client As vSetClient = listOfClientsConfigured(IPAddress)
            ' Removed from configured before being added to connected, so the same entry is never
            ' in both.
            listOfClientsConfigured.Remove(IPAddress)
            AddClientToListOfConnected(client, e)
            RaiseEvent OnClientConnected(client)
        End If
    End Sub

    Protected Friend Sub OnVSetDisconnected(ByVal sender As vSetClient)
        listOfClientsConnected.Remove(sender.Key())
        ' Returning the handset to the configured list lets the same address connect again later.
        AddClientToListOfConfigured(sender.GUID, sender.IPAddressOfDevice, sender.IPAddressOfClient)
        RaiseEvent OnClientDisconnected(sender)
    End Sub

    ''' <summary>
    ''' Does nothing if the device is already configured; if it is connected, that connection is
    ''' dropped and the device is configured afresh.
    ''' </summary>
    Public Sub AddClientToListOfConfigured(ByVal guid As String, ByVal ipAddressOfDevice As String, ByVal ipAddressOfBuddy As String)
        'first check to see if it is already configured
        If (ConfiguredClient(ipAddressOfDevice) Is Nothing) Then
            'if not then check to see whether it is connected (previously connected)
            If (ConnectedClient(ipAddressOfDevice) Is Nothing) Then
                Dim client As New vSetClientVX(Me, ipAddressOfDevice, ipAddressOfBuddy, IPAddressOfServer)
                client.GUID = guid
                listOfClientsConfigured.Add(client.Key(), client)
                LogInfo.WriteLine(String.Format("CONFIGURED Client {0}-{1}. Awaiting connection.", ipAddressOfDevice, ipAddressOfBuddy))
            Else
                'if the client is already connected, for now we just disconnect the existing and configure a client
                System.Console.WriteLine("")
                Dim oldClient As vSetClientVX = ConnectedClient(ipAddressOfDevice)
                oldClient.Disconnect()
                ' The calling thread blocks for one second here.
                System.Threading.Thread.Sleep(1000)
                listOfClientsConnected.Remove(ipAddressOfDevice)
                ' Recursion ends once ConnectedClient no longer finds the address; the next pass
                ' then creates the configured client.
                AddClientToListOfConfigured(guid, ipAddressOfDevice, ipAddressOfBuddy)
            End If
        End If
    End Sub

    Private Sub AddClientToListOfConnected(ByVal c As vSetClient, ByVal e As Core.TcpClientConnectedEventArgs)
        ' Lets the listener re-raise this handset's line state events as its own
        ' OnLineStateChanged.
        AddHandler CType(c, vSetClientVX).OnLineStateChanged, AddressOf LineStateChanged
        c.Init(e.Client, True)
        listOfClientsConnected.Add(c.Key(), c)
        LogInfo.WriteLine(String.Format("CONNECTED client {0}-{1}", c.IPAddressOfDevice, c.IPAddressOfClient))
    End Sub

    Public Event OnClientConnected(ByRef client As vSetClient)
    Public Event OnClientDisconnected(ByRef client As vSetClient)

    ''' <summary>
    ''' Returns the first connected handset holding the line, or Nothing when none does. Passing -1
    ''' matches any handset with no seized line.
    ''' </summary>
    Public Function GetClientBySeizedLineNumber(ByVal lineNumber As Integer) As vSetClient
        Dim client As vSetClient = Nothing
        For Each connectedClient As vSetClient In listOfClientsConnected.Values()
            If connectedClient.SeizedLineNumber = lineNumber Then
                client = connectedClient
                Exit For
            End If
        Next
        Return client
    End Function

    Private Sub LineStateChanged(ByVal sender As vSetClient, ByVal e As VelroTo.VX.VxStudioLineStateChangedEventArgs)
        RaiseEvent OnLineStateChanged(sender, e)
    End Sub

    Public Event OnLineStateChanged(ByVal sender As vSetClient, ByVal e As VelroTo.VX.VxStudioLineStateChangedEventArgs)

    ''' <summary>
    ''' return handset matching IP Address of device
    ''' </summary>
    Public Function ConnectedClient(ByVal ipAddressOfDevice As String) As vSetClientVX
        Return FindClientByIPAddress(listOfClientsConnected, ipAddressOfDevice)
    End Function

    ''' <summary>
    ''' return handset matching IP Address of device
    ''' </summary>
    ''' <param name="ipAddressOfDevice">ip address of handset</param>
    Public Function ConfiguredClient(ByVal ipAddressOfDevice As String) As vSetClientVX
        Return FindClientByIPAddress(listOfClientsConfigured, ipAddressOfDevice)
    End Function

    ''' <summary>
    ''' Exact, case-sensitive key comparison; returns Nothing when the address is absent.
    ''' </summary>
    Private Function FindClientByIPAddress(ByVal clientCollection As Dictionary(Of String, vSetClient), ByVal ipAddressOfClient As String) As vSetClientVX
        Dim client As vSetClient = Nothing
        For Each clientKey As String In clientCollection.Keys
            If clientKey = ipAddressOfClient Then
                client = clientCollection(clientKey)
                Exit For
            End If
        Next
        Return client
    End Function

End Class
