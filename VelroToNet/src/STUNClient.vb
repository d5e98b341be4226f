''' <summary>
''' STUN (RFC 5389) binding request from a local UDP address and port: asks the server which public address and
''' port it sees the request come from.
''' </summary>
Public Class STUNClient
    Implements IDisposable

    Private Const MagicCookie As Integer = &H2112A442
    Private ReadOnly _server As IPEndPoint
    Private ReadOnly _udp As UdpClient

    Public Sub New(server As String, port As Integer, localAddress As IPAddress, localPort As Integer)
        _server = New IPEndPoint(Dns.GetHostAddresses(server).First(Function(a) a.AddressFamily = AddressFamily.InterNetwork), port)
        _udp = New UdpClient(New IPEndPoint(localAddress, localPort))
        _udp.Client.ReceiveTimeout = 1000
    End Sub

    ''' <summary>The mapped address from the server's answer (sent up to 3 times), or Nothing.</summary>
    Public Function RequestMappedAddress() As IPEndPoint
        Dim request(19) As Byte
        request(1) = 1 ' Binding request, no attributes
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(MagicCookie)).CopyTo(request, 4)
        Dim transactionId(11) As Byte
        Dim rng As New Random()
        rng.NextBytes(transactionId)
        transactionId.CopyTo(request, 8)
        For attempt As Integer = 1 To 3
            _udp.Send(request, request.Length, _server)
            Try
                Dim from As IPEndPoint = Nothing
                Dim answer As Byte() = _udp.Receive(from)
                If answer.Length >= 20 AndAlso answer(0) = 1 AndAlso answer(1) = 1 AndAlso answer.Skip(8).Take(12).SequenceEqual(transactionId) Then Return ParseMappedAddress(answer)
            Catch ex As SocketException
                ' no answer in time: send again
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>Reads XOR-MAPPED-ADDRESS (0x0020) or MAPPED-ADDRESS (0x0001), IPv4 only.</summary>
    Private Shared Function ParseMappedAddress(answer As Byte()) As IPEndPoint
        Dim pos As Integer = 20
        While pos + 4 <= answer.Length
            Dim type As Integer = answer(pos) * 256 + answer(pos + 1)
            Dim length As Integer = answer(pos + 2) * 256 + answer(pos + 3)
            If (type = &H20 OrElse type = &H1) AndAlso length >= 8 AndAlso answer(pos + 5) = 1 Then
                Dim port As Integer = answer(pos + 6) * 256 + answer(pos + 7)
                Dim address As Byte() = answer.Skip(pos + 8).Take(4).ToArray()
                If type = &H20 Then
                    port = port Xor &H2112
                    For i As Integer = 0 To 3
                        address(i) = address(i) Xor answer(4 + i)
                    Next
                End If
                Return New IPEndPoint(New IPAddress(address), port)
            End If
            pos += 4 + ((length + 3) \ 4) * 4
        End While
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _udp.Close()
    End Sub
End Class
