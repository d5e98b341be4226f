''' <summary>
''' A connected TCP stream. The constructor connects (throwing SocketException on failure); received bytes are
''' raised as they arrive in DataReceived (receiving starts when the first handler is added); Disconnected is
''' raised once when the remote side closes or the connection fails, not after Dispose.
''' </summary>
Public Class TcpClient
    Implements IDisposable

    Private ReadOnly _socket As Socket
    Private ReadOnly _name As String
    Private ReadOnly _remote As IPEndPoint
    Private ReadOnly _buffer(8191) As Byte
    Private _dataReceived As EventHandler(Of DataReceivedEventArgs)
    Private _receiving As Integer
    Private _closed As Integer

    Public Event DataSent As EventHandler(Of DataSentEventArgs)
    Public Event Disconnected As EventHandler

    Public Sub New(remote As IPEndPoint, name As String)
        _name = name
        _remote = remote
        _socket = New Socket(remote.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        _socket.Connect(remote)
    End Sub

    Public Custom Event DataReceived As EventHandler(Of DataReceivedEventArgs)
        AddHandler(value As EventHandler(Of DataReceivedEventArgs))
            _dataReceived = CType([Delegate].Combine(_dataReceived, value), EventHandler(Of DataReceivedEventArgs))
            If Interlocked.Exchange(_receiving, 1) = 0 Then BeginReceive()
        End AddHandler
        RemoveHandler(value As EventHandler(Of DataReceivedEventArgs))
            _dataReceived = CType([Delegate].Remove(_dataReceived, value), EventHandler(Of DataReceivedEventArgs))
        End RemoveHandler
        RaiseEvent(sender As Object, e As DataReceivedEventArgs)
            Dim handler = _dataReceived
            If handler IsNot Nothing Then handler(sender, e)
        End RaiseEvent
    End Event

    Public Sub SendPacket(data As Byte())
        _socket.Send(data)
        RaiseEvent DataSent(Me, New DataSentEventArgs())
    End Sub

    Public Sub SendPacketAsync(data As Byte(), state As Object)
        _socket.BeginSend(data, 0, data.Length, SocketFlags.None, AddressOf SendDone, state)
    End Sub

    Private Sub SendDone(result As IAsyncResult)
        Try
            _socket.EndSend(result)
            RaiseEvent DataSent(Me, New DataSentEventArgs())
        Catch ex As Exception
            OnConnectionLost()
        End Try
    End Sub

    Private Sub BeginReceive()
        Try
            _socket.BeginReceive(_buffer, 0, _buffer.Length, SocketFlags.None, AddressOf ReceiveDone, Nothing)
        Catch ex As Exception
            OnConnectionLost()
        End Try
    End Sub

    Private Sub ReceiveDone(result As IAsyncResult)
        Dim count As Integer
        Try
            count = _socket.EndReceive(result)
        Catch ex As Exception
            count = 0
        End Try
        If count = 0 Then
            OnConnectionLost()
            Return
        End If
        Dim data(count - 1) As Byte
        Array.Copy(_buffer, data, count)
        RaiseEvent DataReceived(Me, New DataReceivedEventArgs(data))
        BeginReceive()
    End Sub

    Private Sub OnConnectionLost()
        If Interlocked.Exchange(_closed, 1) = 0 Then
            _socket.Close()
            RaiseEvent Disconnected(Me, EventArgs.Empty)
        End If
    End Sub

    Public Sub Close()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Interlocked.Exchange(_closed, 1) = 0 Then _socket.Close()
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("TcpClient {0} {1}", _name, _remote)
    End Function
End Class

Public Class DataReceivedEventArgs
    Inherits EventArgs

    Public Sub New(data As Byte())
        Me.Data = data
    End Sub

    Public ReadOnly Property Data As Byte()
End Class

Public Class DataSentEventArgs
    Inherits EventArgs
End Class
