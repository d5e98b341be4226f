Imports System.Net
Imports System.Net.Sockets
Imports VelroTo.Common

Public Class TcpServer : Implements IDisposable

    Public Event ClientConnected As EventHandler(Of TcpClientConnectedEventArgs)

    Public Sub New(ByVal port As Int32)
        'Start Listener
        _Listener = New TcpListener(IPAddress.Any, port)
        _Listener.Start()
        ' Accepting starts before any caller can subscribe, so a connection arriving first is
        ' raised to no handler.
        _Listener.BeginAcceptTcpClient(New AsyncCallback(AddressOf AcceptTcpClient), Nothing)
    End Sub

    Private _Listener As TcpListener
    Private Sub AcceptTcpClient(ByVal ar As IAsyncResult)
        Try
            ' Close sets _Listener to Nothing, so a callback that fires after Close exits
            ' here.
            If _Listener Is Nothing Then Exit Try

            ' Throws ObjectDisposedException once the listener is stopped; that case is
            ' swallowed below.
            Dim client As TcpClient = _Listener.EndAcceptTcpClient(ar)

            ' A handler exception is logged and does not stop the accept loop.
            Try
                'Raise client connected event
                RaiseEvent ClientConnected(Me, New TcpClientConnectedEventArgs(client))
            Catch ex As Exception
                Log.General.WriteError("TcpServer.AcceptTcpClient - NewClient - {0}", ex.ToString)
            End Try
            ' Only one accept is pending at a time, and the next starts only after handlers
            ' return. Any exception before this line, other than a socket error, ends
            ' accepting for good.
            _Listener.BeginAcceptTcpClient(New AsyncCallback(AddressOf AcceptTcpClient), Nothing)
        Catch ex As ObjectDisposedException
        Catch ex As SocketException
            Log.General.WriteError("TcpServer.ConnectClient - {0}", ex.ToString)
            Try
                Dim listener As TcpListener = _Listener
                If listener IsNot Nothing Then listener.BeginAcceptTcpClient(New AsyncCallback(AddressOf AcceptTcpClient), Nothing)
            Catch ex2 As ObjectDisposedException
            Catch ex2 As Exception
                Log.General.WriteError("TcpServer.ConnectClient - {0}", ex2.ToString)
            End Try
        Catch ex As Exception
            Log.General.WriteError("TcpServer.ConnectClient - {0}", ex.ToString)
        End Try
    End Sub
    Public Sub Close()
        Try
            ' The null check makes repeated Close calls harmless.
            If _Listener IsNot Nothing Then
                _Listener.Stop()
                _Listener = Nothing
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class

Public Class TcpClientConnectedEventArgs : Inherits EventArgs
    ''' <summary>
    ''' TcpServer keeps no reference to the client, so closing it is up to the event handler.
    ''' </summary>
    Public ReadOnly Client As TcpClient
    Public Sub New(ByVal client As TcpClient)
        Me.Client = client
    End Sub
End Class
