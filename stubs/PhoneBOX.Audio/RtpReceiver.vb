' Stand-in for the PhoneBOX audio engine: the RTP media provider. It receives RTP on a local
' endpoint (unicast, or a multicast Livewire stream), decodes the payload to 16-bit samples and
' hands them to its device. Payloads: 0 u-law and 8 A-law (8 kHz mono), 10/11 L16 (44.1 kHz
' stereo/mono); 9 (G.722) is not decoded; any other type is taken as a Livewire stream, L24 48 kHz
' stereo.

Namespace Providers

    Public Delegate Sub SampleSink(samples As Short(), channels As Integer, sampleRate As Integer)

    Public NotInheritable Class RtpReceiver
        Implements IDisposable

        Private ReadOnly _Client As UdpClient
        Private ReadOnly _Sink As SampleSink

        ''' <param name="multicastInterface">For a multicast endpoint, the local address to join the group on.</param>
        Public Sub New(localEndPoint As IPEndPoint, sink As SampleSink, Optional multicastInterface As IPAddress = Nothing)
            _Sink = sink
            _Client = New UdpClient(AddressFamily.InterNetwork)
            Dim multicast As Boolean = localEndPoint.Address.GetAddressBytes()(0) >= 224 AndAlso localEndPoint.Address.GetAddressBytes()(0) <= 239
            Try
                If multicast Then _Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                Try
                    _Client.Client.Bind(localEndPoint)
                Catch ex As SocketException When multicast
                    ' Where a socket can't be bound to a group address, take the port on every address.
                    _Client.Client.Bind(New IPEndPoint(IPAddress.Any, localEndPoint.Port))
                End Try
                If multicast Then _Client.JoinMulticastGroup(localEndPoint.Address, If(multicastInterface, IPAddress.Any))
            Catch
                _Client.Close()
                Throw
            End Try
            Dim worker As New Thread(AddressOf ReceiveLoop) With {.IsBackground = True, .Name = "RTP " & localEndPoint.ToString()}
            worker.Start()
        End Sub

        Public ReadOnly Property LocalEndPoint As IPEndPoint
            Get
                Return DirectCast(_Client.Client.LocalEndPoint, IPEndPoint)
            End Get
        End Property

        Private Sub ReceiveLoop()
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Try
                Do
                    Dim packet As Byte() = _Client.Receive(from)
                    Dim channels, rate As Integer
                    Dim samples As Short() = Decode(packet, channels, rate)
                    If samples IsNot Nothing AndAlso samples.Length > 0 Then _Sink(samples, channels, rate)
                Loop
            Catch ex As ObjectDisposedException
            Catch ex As SocketException
            Catch ex As Exception
                Trace.WriteLine("RtpReceiver stopped: " & ex.ToString())
            End Try
        End Sub

        ''' <summary>The samples of one RTP packet (Nothing when it is not RTP version 2 or carries no payload).</summary>
        Public Shared Function Decode(packet As Byte(), ByRef channels As Integer, ByRef sampleRate As Integer) As Short()
            If packet.Length < 12 OrElse (packet(0) >> 6) <> 2 Then Return Nothing
            Dim offset As Integer = 12 + 4 * (packet(0) And &HF)
            If (packet(0) And &H10) <> 0 AndAlso packet.Length >= offset + 4 Then offset += 4 + 4 * (CInt(packet(offset + 2)) * 256 + packet(offset + 3))
            Dim length As Integer = packet.Length - offset
            If (packet(0) And &H20) <> 0 Then length -= packet(packet.Length - 1)
            If length <= 0 Then Return Nothing
            Dim payloadType As Integer = packet(1) And &H7F
            Select Case payloadType
                Case 0, 8
                    channels = 1 : sampleRate = 8000
                    Dim samples(length - 1) As Short
                    For i As Integer = 0 To length - 1
                        samples(i) = If(payloadType = 0, MuLaw(packet(offset + i)), ALaw(packet(offset + i)))
                    Next
                    Return samples
                Case 9
                    Return Nothing ' G.722: no decoder here, the recording keeps time with silence
                Case 10, 11
                    channels = If(payloadType = 10, 2, 1) : sampleRate = 44100
                    Return BigEndian(packet, offset, length, 2)
                Case Else
                    channels = 2 : sampleRate = 48000
                    Return BigEndian(packet, offset, length, 3)
            End Select
        End Function

        ''' <summary>Big-endian linear samples of 2 or 3 bytes, kept to their top 16 bits.</summary>
        Private Shared Function BigEndian(packet As Byte(), offset As Integer, length As Integer, bytesPerSample As Integer) As Short()
            Dim samples(length \ bytesPerSample - 1) As Short
            For i As Integer = 0 To samples.Length - 1
                Dim value As Integer = (CInt(packet(offset + i * bytesPerSample)) << 8) Or packet(offset + i * bytesPerSample + 1)
                samples(i) = CShort(If(value > 32767, value - 65536, value))
            Next
            Return samples
        End Function

        ''' <summary>G.711 u-law to linear.</summary>
        Private Shared Function MuLaw(code As Byte) As Short
            Dim u As Integer = (Not CInt(code)) And &HFF
            Dim t As Integer = (((u And &HF) << 3) + &H84) << ((u And &H70) >> 4)
            Return CShort(If((u And &H80) <> 0, &H84 - t, t - &H84))
        End Function

        ''' <summary>G.711 A-law to linear.</summary>
        Private Shared Function ALaw(code As Byte) As Short
            Dim a As Integer = CInt(code) Xor &H55
            Dim t As Integer = (a And &HF) << 4
            Dim segment As Integer = (a And &H70) >> 4
            If segment = 0 Then t += 8 Else t = (t + &H108) << (segment - 1)
            Return CShort(If((a And &H80) <> 0, t, -t))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Client.Close()
        End Sub
    End Class

End Namespace
