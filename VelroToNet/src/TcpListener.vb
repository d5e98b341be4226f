''' <summary>Accepts TCP connections on a port and raises NewClient for each one.</summary>
Public Class TcpListener
    Private _listener As Sockets.TcpListener

    Public Event NewClient(sender As Object, e As NewTcpClientEventArgs)

    ''' <summary>Starts listening on all local addresses, or on localAddress when given.</summary>
    Public Sub Listen(port As Integer, Optional localAddress As IPAddress = Nothing)
        _listener = New Sockets.TcpListener(If(localAddress, IPAddress.Any), port)
        _listener.Start()
        _listener.BeginAcceptTcpClient(AddressOf Accepted, _listener)
    End Sub

    Private Sub Accepted(result As IAsyncResult)
        Dim listener = DirectCast(result.AsyncState, Sockets.TcpListener)
        Dim client As Sockets.TcpClient
        Try
            client = listener.EndAcceptTcpClient(result)
            listener.BeginAcceptTcpClient(AddressOf Accepted, listener)
        Catch ex As Sockets.SocketException
            Try
                listener.BeginAcceptTcpClient(AddressOf Accepted, listener)
            Catch
            End Try
            Return
        Catch ex As Exception
            Return ' closed
        End Try
        RaiseEvent NewClient(Me, New NewTcpClientEventArgs(client))
    End Sub

    Public Sub Close()
        If _listener IsNot Nothing Then _listener.Stop()
    End Sub
End Class

Public Class NewTcpClientEventArgs
    Inherits EventArgs

    Public Sub New(client As Sockets.TcpClient)
        TcpClient = client
    End Sub

    Public ReadOnly Property TcpClient As Sockets.TcpClient
End Class
