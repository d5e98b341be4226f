''' <summary>
''' Packets over an accepted TCP connection. One packet is one line: the packet id and its parameters separated
''' by tabs, each parameter as invariant text escaped with Uri.EscapeDataString, ended by CR LF.
''' Received parameters are Strings.
''' </summary>
Public Class BBTcpClient
    Private ReadOnly _client As Sockets.TcpClient
    Private ReadOnly _remote As EndPoint
    Private ReadOnly _writeLock As New Object

    Public Event DataReceived(sender As Object, e As BBTcpClientDataReceived)
    Public Event Disconnected(sender As Object, e As EventArgs)

    Public Sub New(client As Sockets.TcpClient)
        _client = client
        _remote = client.Client.RemoteEndPoint
        Dim reader As New Thread(AddressOf ReadLoop) With {.IsBackground = True, .Name = ToString()}
        reader.Start()
    End Sub

    Public Sub Send(packetId As Integer, parameters As ArrayList)
        Dim fields As New List(Of String) From {packetId.ToString(Globalization.CultureInfo.InvariantCulture)}
        For Each p As Object In parameters
            fields.Add(Uri.EscapeDataString(Convert.ToString(p, Globalization.CultureInfo.InvariantCulture)))
        Next
        Dim data As Byte() = Encoding.UTF8.GetBytes(String.Join(vbTab, fields) & vbCrLf)
        SyncLock _writeLock
            _client.GetStream().Write(data, 0, data.Length)
        End SyncLock
    End Sub

    Private Sub ReadLoop()
        Try
            Using reader As New IO.StreamReader(_client.GetStream(), Encoding.UTF8)
                Do
                    Dim line As String = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    If line.Length = 0 Then Continue Do
                    Dim fields As String() = line.Split(CChar(vbTab))
                    Dim parameters As New ArrayList()
                    For Each f As String In fields.Skip(1)
                        parameters.Add(Uri.UnescapeDataString(f))
                    Next
                    RaiseEvent DataReceived(Me, New BBTcpClientDataReceived(Integer.Parse(fields(0), Globalization.CultureInfo.InvariantCulture), parameters))
                Loop
            End Using
        Catch ex As Exception
            ' the connection failed or the peer sent something that is not a packet: the connection ends
        End Try
        _client.Close()
        RaiseEvent Disconnected(Me, EventArgs.Empty)
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("BBTcpClient {0}", _remote)
    End Function
End Class

Public Class BBTcpClientDataReceived
    Inherits EventArgs

    Public Sub New(packetId As Integer, parameters As ArrayList)
        Me.PacketId = packetId
        Me.Parameters = parameters
    End Sub

    Public ReadOnly Property PacketId As Integer
    Public ReadOnly Property Parameters As ArrayList
End Class
