Imports System.Threading
Imports VelroTo
Imports VelroTo.Common

Public MustInherit Class RemotingServer
    ''' <summary>
    ''' Never assigned in this class, so a derived class must set it before any client connects, or
    ''' ClientConnected fails.
    ''' </summary>
    Protected _CallProvider As CallProviderServer
    Protected WithEvents _TcpServer As TcpServer

    Public Shared clientLog As New SwitchLog("Client", "Client", Diagnostics.TraceLevel.Info, Common.Log.Instance)

    ''' <summary>
    ''' Listens only when the licence allows at least one buddy; otherwise _TcpServer stays Nothing
    ''' and CloseChannel does nothing.
    ''' </summary>
    Protected Sub StartServer(ByVal port As Integer)
        ' Specifically check if buddies are 0 as this is the ONLY case where we shouldn't start the port - otherwise
        ' there are some ADO / address in use problems.... !!
        If Licensing.BuddiesAllowed <= 0 Then Exit Sub

        _TcpServer = New TcpServer(port)
    End Sub


    ''' <summary>
    ''' Close the channel, so that it can't be connected to
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseChannel()

        ' No channel created with zero buddies allowed
        If _TcpServer IsNot Nothing Then
            _TcpServer.Dispose()
            _TcpServer = Nothing
        End If
    End Sub

    Public ReadOnly Property CallProvider() As CallProviderServer
        Get
            Return _CallProvider
        End Get
    End Property

    ''' <summary>
    ''' Each accepted socket is wrapped without starting reads and with an 8192-byte send buffer;
    ''' reading starts in ClientConnected once registration succeeds.
    ''' </summary>
    Private Sub _TcpServer_ClientConnected(ByVal sender As Object, ByVal e As TcpClientConnectedEventArgs) Handles _TcpServer.ClientConnected
        ClientConnected(New BinaryClient(e.Client, False, 8192))
    End Sub

    ''' <summary>
    ''' The handlers are attached before registration, so a disconnect or error raised from then on
    ''' already reaches DisconnectClient.
    ''' </summary>
    Friend Sub ClientConnected(ByVal tcpClient As BinaryClient)
        Dim client As New CallProviderClientProxy(tcpClient, _CallProvider)

        AddHandler client.Disconnected, AddressOf Client_Disconnected
        AddHandler client.ConnectionError, AddressOf Client_Disconnected

        Try
            _CallProvider.RegisterClient(client, tcpClient.RemoteEndPoint.ToString)
            ' False skips the 5-second wait; reads start only after registration, so a rejected
            ' client never has a read posted.
            tcpClient.startListening(False)
            ' The confirmation is sent on a pool thread so this method returns without waiting on
            ' the send; a failure there disconnects the client.
            ThreadPool.QueueUserWorkItem(AddressOf SendConfirmConnected, client)
        Catch ex As Exception
            ' Sent synchronously, unlike the confirmation: the client is told the allowed buddy
            ' count, then disconnected, and the exception goes on to the caller.
            SendAllBuddiesInUse(client)
            Log.General.WriteWarning("Error during ClientConnected - {0} - disconnect client", ex.Message)
            If client IsNot Nothing Then DisconnectClient(client)
            Throw
        End Try
    End Sub

    Private Sub SendConfirmConnected(ByVal state As Object)
        Dim client As CallProviderClientProxy = CType(state, CallProviderClientProxy)
        Try
            client.ConfirmConnected()
        Catch ex As Exception
            Log.General.WriteError("SendConfirmConnected error - {0} - disconnect client", ex.ToString)
            DisconnectClient(client)
        End Try
    End Sub

    Private Sub SendAllBuddiesInUse(ByVal state As Object)
        Dim client As CallProviderClientProxy = CType(state, CallProviderClientProxy)
        Try
            client.AllBuddiesInUse(Licensing.BuddiesAllowed)
        Catch ex As Exception
            Log.General.WriteError("SendAllBuddiesInUse error - {0} - disconnect client", ex.ToString)
            DisconnectClient(client)
        End Try
    End Sub

    Private Sub Client_Disconnected(ByVal sender As Object, ByVal e As EventArgs)
        Dim client As CallProviderClientProxy = CType(sender, CallProviderClientProxy)
        DisconnectClient(client)
    End Sub

    Private Sub DisconnectClient(ByVal client As CallProviderClientProxy)
        ' Handlers are removed first so a later Disconnected or ConnectionError from the same
        ' proxy does not run this again.
        RemoveHandler client.Disconnected, AddressOf Client_Disconnected
        RemoveHandler client.ConnectionError, AddressOf Client_Disconnected
        _CallProvider.DisconnectBuddy(client, True)

        client.Dispose()
        client = Nothing

    End Sub

End Class
