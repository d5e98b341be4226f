''' <summary>A SIP transport (RFC 3261 §18): raises each received message as text with its sender.</summary>
Public MustInherit Class SIPTransport
    Public Enum TransportProtocol
        UDP
        TCP
    End Enum

    Public Event DataReceived As EventHandler(Of UADataReceivedEventArgs)

    ''' <summary>While False, received data is dropped.</summary>
    Public Property Enabled As Boolean = True

    Public MustOverride Sub Close()

    ''' <summary>Handler faults are logged so that the receive loop goes on.</summary>
    Protected Sub OnDataReceived(data As String, endPoint As IPEndPoint)
        If Not Enabled Then Return
        Try
            RaiseEvent DataReceived(Me, New UADataReceivedEventArgs(data, endPoint))
        Catch ex As Exception
            SIPClient.Log.WriteError("{0} - data from {1} - {2}", Me.GetType().Name, endPoint, ex)
        End Try
    End Sub
End Class

''' <summary>UDP on the given local port (all addresses); one datagram is one message.</summary>
Public Class SIPTransportUDP
    Inherits SIPTransport

    Private ReadOnly _client As UdpClient

    Public Sub New(port As Integer)
        _client = New UdpClient(New IPEndPoint(IPAddress.Any, port))
        Dim receiver As New Thread(AddressOf ReceiveLoop) With {.IsBackground = True, .Name = "SIP UDP " & port}
        receiver.Start()
    End Sub

    Private Sub ReceiveLoop()
        Do
            Dim from As IPEndPoint = Nothing
            Dim data As Byte()
            Try
                data = _client.Receive(from)
            Catch ex As SocketException When ex.SocketErrorCode = SocketError.ConnectionReset
                Continue Do ' ICMP port unreachable for an earlier send
            Catch ex As Exception
                Return ' closed
            End Try
            OnDataReceived(Encoding.UTF8.GetString(data), from)
        Loop
    End Sub

    Public Sub SendPacket(data As Byte(), destination As IPEndPoint)
        _client.Send(data, data.Length, destination)
    End Sub

    Public Overrides Sub Close()
        _client.Close()
    End Sub
End Class

''' <summary>TCP listener on the given port; messages are cut from each stream by the blank line and Content-Length (RFC 3261 §18.3).</summary>
Public Class SIPTransportTCP
    Inherits SIPTransport

    Private ReadOnly _listener As TcpListener
    Private ReadOnly _clients As New List(Of TcpClient)

    Public Sub New(port As Integer)
        _listener = New TcpListener(IPAddress.Any, port)
        _listener.Start()
        Dim accepter As New Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = "SIP TCP " & port}
        accepter.Start()
    End Sub

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient
            Try
                client = _listener.AcceptTcpClient()
            Catch ex As Exception
                Return ' stopped
            End Try
            SyncLock _clients
                _clients.Add(client)
            End SyncLock
            Dim reader As New Thread(Sub() ReadLoop(client)) With {.IsBackground = True}
            reader.Start()
        Loop
    End Sub

    Private Sub ReadLoop(client As TcpClient)
        Dim from = CType(client.Client.RemoteEndPoint, IPEndPoint)
        Dim buffer As New List(Of Byte), chunk(4095) As Byte
        Try
            Do
                Dim count = client.GetStream().Read(chunk, 0, chunk.Length)
                If count = 0 Then Exit Do
                buffer.AddRange(chunk.Take(count))
                Do
                    ' Latin-1 keeps one char per byte, so text positions are byte counts.
                    Dim text = Encoding.GetEncoding(28591).GetString(buffer.ToArray())
                    Dim headerEnd = text.IndexOf(ControlChars.CrLf & ControlChars.CrLf, StringComparison.Ordinal)
                    If headerEnd < 0 Then Exit Do
                    Dim length = RegularExpressions.Regex.Match(text.Substring(0, headerEnd), "^(?:Content-Length|l)[ \t]*:[ \t]*(\d+)", RegularExpressions.RegexOptions.IgnoreCase Or RegularExpressions.RegexOptions.Multiline)
                    Dim total = headerEnd + 4 + If(length.Success, CInt(length.Groups(1).Value), 0)
                    If buffer.Count < total Then Exit Do
                    OnDataReceived(Encoding.UTF8.GetString(buffer.ToArray(), 0, total), from)
                    buffer.RemoveRange(0, total)
                Loop
            Loop
        Catch ex As Exception
            ' connection closed
        Finally
            SyncLock _clients
                _clients.Remove(client)
            End SyncLock
            client.Close()
        End Try
    End Sub

    Public Overrides Sub Close()
        _listener.Stop()
        SyncLock _clients
            For Each client In _clients.ToArray()
                client.Close()
            Next
        End SyncLock
    End Sub
End Class
