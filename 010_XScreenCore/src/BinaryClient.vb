Imports System.Net
Imports System.Threading
Imports System.Net.Sockets

Imports VelroTo
Imports VelroTo.Common

Public Class BinaryClient

    ''' <summary>
    ''' Shared by every instance; DataReceived checks its level before building hex dumps, so that
    ''' formatting happens only at Verbose.
    ''' </summary>
    Public Shared ReadOnly Log As New SwitchLog("BinClient", "BinClient", Diagnostics.TraceLevel.Info, Common.Log.Instance)

    ''' <summary>
    ''' Each BeginRead fills at most this many bytes, so a longer frame arrives over several
    ''' callbacks and is put together in ReceivedBuffer.
    ''' </summary>
    Private Const RECEIVEBUFFERSIZE As Integer = 1024

    Public Event Disconnected(ByVal client As BinaryClient)
    ''' <summary>
    ''' Raised once for each complete frame, with only the payload and no 4-byte length prefix, on
    ''' the thread that runs the read callback.
    ''' </summary>
    Public Event Data(ByVal client As BinaryClient, ByVal data As Byte())

    Private TCP As TcpClient
    Private NetStrm As NetworkStream

    Protected _RemoteEndPoint As IPEndPoint
    Private byReceived() As Byte
    ''' <summary>
    ''' Bytes received but not yet delivered, or Nothing when none are pending; once
    ''' stripPacketLength has run, it starts at the payload of the current frame.
    ''' </summary>
    Private ReceivedBuffer() As Byte
    ''' <summary>
    ''' Payload length of the frame being assembled, or 0 while fewer than 4 header bytes are
    ''' buffered.
    ''' </summary>
    Private ExpectedPacketLength As Integer
    ''' <summary>
    ''' Only FarEndDisconnect sets and checks this; the receive path raises Disconnected without
    ''' looking at it.
    ''' </summary>
    Public HasDisconnected As Boolean


    ''' <summary>
    ''' Wraps a connection that is already open; with startListeningNow the calling thread can block
    ''' up to 5 seconds for the first bytes before the first read is posted.
    ''' </summary>
    Public Sub New(ByVal tcpclient As TcpClient, ByVal startListeningNow As Boolean, ByVal sendBufferSize As Integer)
        MyBase.New()
        Thread.Sleep(200)

        TCP = tcpclient
        TCP.ReceiveTimeout = 1000
        TCP.SendTimeout = 1000
        TCP.SendBufferSize = sendBufferSize
        ' Turns off Nagle coalescing so each small frame goes out at once.
        TCP.NoDelay = True

        _RemoteEndPoint = CType(tcpclient.Client.RemoteEndPoint, IPEndPoint)

        NetStrm = TCP.GetStream

        If startListeningNow Then startListening(True)
    End Sub

    Public ReadOnly Property RemoteEndPoint() As IPEndPoint
        Get
            Return _RemoteEndPoint
        End Get
    End Property


    ''' <summary>
    ''' Opens an outgoing connection; Connect blocks until the socket connects or throws.
    ''' </summary>
    Public Sub New(ByVal address As IPAddress, ByVal iPort As Integer, _
        ByVal startListeningNow As Boolean, ByVal sendBufferSize As Integer)
        MyBase.New()
        Try

            _RemoteEndPoint = New IPEndPoint(address, iPort)

            TCP = New TcpClient


            TCP.SendTimeout = 1000
            TCP.ReceiveTimeout = 1000
            TCP.SendBufferSize = sendBufferSize
            TCP.NoDelay = True

            TCP.Connect(_RemoteEndPoint)

            NetStrm = TCP.GetStream

            If startListeningNow Then startListening(True)
        Catch ex As Exception
            If TCP IsNot Nothing Then
                If TCP.Connected Then TCP.GetStream.Close(1000)
                TCP.Close()
                TCP = Nothing
            End If
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' NetStrm stays assigned here, so only the zero-byte path in DataReceived makes sendData
    ''' report Not connected.
    ''' </summary>
    Public Sub close()
        Try
            If NetStrm IsNot Nothing Then
                NetStrm.Close()
            End If

            If TCP IsNot Nothing Then
                TCP.Close()
            End If
        Catch ex As Exception
            Log.WriteError("{0} - close - {1}", Me.ToString, ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' After the first read is posted, DataReceived posts each next one, so there is at most one
    ''' outstanding read per client.
    ''' </summary>
    Public Sub startListening(ByVal waitForDataFirst As Boolean)
        If waitForDataFirst Then waitForData()
        StartReading()
    End Sub


    Private Sub waitForData()
        If NetStrm.DataAvailable Then Exit Sub
        Dim TickCountStart As Single = Environment.TickCount
        ' Polls every 10 ms for about 5000 ms of TickCount and returns either way, so reading
        ' starts even if nothing has arrived.
        While Not NetStrm.DataAvailable AndAlso TickCountStart + 5000.0! > Environment.TickCount
            Thread.Sleep(10)
        End While

        Log.WriteVerbose(Me.ToString & " - Waited " & Environment.TickCount - TickCountStart & "ms for data... available? - " & NetStrm.DataAvailable)
    End Sub


    ''' <summary>
    ''' If posting the read fails it returns False and no further reads happen for this client.
    ''' </summary>
    Private Function StartReading() As Boolean
        byReceived = New Byte(RECEIVEBUFFERSIZE - 1) {}
        Try
            NetStrm.BeginRead(byReceived, 0, RECEIVEBUFFERSIZE, AddressOf DataReceived, Nothing)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Appends the new bytes, delivers as many complete length-prefixed frames as are buffered,
    ''' then posts the next read.
    ''' </summary>
    Private Sub DataReceived(ByVal ar As IAsyncResult)
        ' The networkstream can close() between checking for isnothing and the EndRead call below
        If IsNothing(NetStrm) Then Exit Sub
        Dim BytesReceived As Integer

        Try
            BytesReceived = NetStrm.EndRead(ar)
            ' BytesReceived equals 0:  There is no connection
            If BytesReceived = 0 Then
                ' The stream is closed and set to Nothing so sendData throws Not connected, and no
                ' further read is posted.
                Log.WriteWarning("BinaryClient_DataReceived - 0 bytes received - closing NetStrm")
                If Not IsNothing(NetStrm) Then
                    NetStrm.Close()
                    NetStrm = Nothing
                End If
                RaiseEvent Disconnected(Me)
                Exit Sub
            Else

                If Log.Level >= TraceLevel.Verbose Then
                    ' Only the first 100 bytes are dumped as hex for larger reads.
                    If BytesReceived > 100 Then
                        Log.WriteVerbose("{0} received {1} bytes - {2}...", Me.ToString, BytesReceived, BitConverter.ToString(byReceived, 0, 100))

                    Else
                        Log.WriteVerbose("{0} received {1} bytes - {2}", Me.ToString, BytesReceived, BitConverter.ToString(byReceived, 0, BytesReceived))

                    End If
                End If

                ' Example: the first callback brings 3 header bytes; stripPacketLength leaves
                ' ExpectedPacketLength at 0, and the next callback appends and tries again because
                ' it is still 0.
                If ReceivedBuffer Is Nothing Then
                    ReDim ReceivedBuffer(BytesReceived - 1)
                    Array.Copy(byReceived, 0, ReceivedBuffer, 0, BytesReceived)
                    stripPacketLength()
                Else
                    ReDim Preserve ReceivedBuffer(ReceivedBuffer.Length + BytesReceived - 1)
                    Array.Copy(byReceived, 0, ReceivedBuffer, ReceivedBuffer.Length - BytesReceived, BytesReceived)
                    If ExpectedPacketLength = 0 Then
                        stripPacketLength()
                    End If
                End If


                ' Example: after a 5-byte payload, 6 more bytes are buffered: a 4-byte header
                ' giving 10 and 2 payload bytes. The first pass raises Data with 5 bytes, shifts
                ' the 6 down and strips the header, leaving 2 bytes with 10 expected, so the loop
                ' stops.
                Do While ReceivedBuffer.Length >= ExpectedPacketLength AndAlso ExpectedPacketLength > 0
                    Dim byteDataPacket(ExpectedPacketLength - 1) As Byte

                    ' Get the message
                    Array.Copy(ReceivedBuffer, byteDataPacket, byteDataPacket.Length)

                    ' Handlers run synchronously, so the next read is not posted until every
                    ' handler for every complete frame has returned.
                    RaiseEvent Data(Me, byteDataPacket)

                    ' An exact fit resets to the empty state so the next callback starts a new
                    ' frame.
                    If ReceivedBuffer.Length = ExpectedPacketLength Then
                        ReceivedBuffer = Nothing
                        ExpectedPacketLength = 0
                        Exit Do
                    Else
                        Array.Copy(ReceivedBuffer, ExpectedPacketLength, ReceivedBuffer, 0, ReceivedBuffer.Length - ExpectedPacketLength)
                        ReDim Preserve ReceivedBuffer(ReceivedBuffer.Length - ExpectedPacketLength - 1)
                        stripPacketLength()

                    End If

                Loop
            End If

            ' Reached only after normal processing; after any exception no new read is posted.
            StartReading()
        Catch ex As ObjectDisposedException
        Catch ex As IO.IOException
            Log.WriteWarning("{0} - IO Exception, signalling disconnect", Me.ToString)
            RaiseEvent Disconnected(Me)
        Catch ex As Exception
            Log.WriteError(ex.ToString)
            RaiseEvent Disconnected(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a 4-byte big-endian unsigned length from the front of ReceivedBuffer and removes those
    ''' bytes; for example 00 00 01 2C gives 300.
    ''' </summary>
    Private Sub stripPacketLength()
        Try
            If ReceivedBuffer.Length >= 4 Then
                Dim byLength(3) As Byte
                Array.Copy(ReceivedBuffer, byLength, 4)
                ' The reversal assumes a little-endian host, while sendData checks IsLittleEndian
                ' before reversing.
                Array.Reverse(byLength)
                ' CInt throws for values above Int32.MaxValue; the handler below logs it and
                ' rethrows into DataReceived, which raises Disconnected.
                ExpectedPacketLength = CInt(BitConverter.ToUInt32(byLength, 0))

                Array.Copy(ReceivedBuffer, 4, ReceivedBuffer, 0, ReceivedBuffer.Length - 4)
                ' The new upper bound after removing 4 bytes; with exactly 4 bytes buffered this
                ' leaves an empty array.
                ReDim Preserve ReceivedBuffer(ReceivedBuffer.Length - 5)

                Log.WriteVerbose("{0} - expected packet length is {1} bytes ({2} bytes buffered)", Me.ToString, _
                        ExpectedPacketLength, ReceivedBuffer.Length)
            Else
                Log.WriteVerbose("{0} - received buffer too short ({1}) - not calulating packet length", Me.ToString, _
                        ReceivedBuffer.Length)
                ExpectedPacketLength = 0
            End If
        Catch ex As Exception

            Log.WriteError("{0} - StripPacketLength - Received buffer length:{1} ({2})", Me.ToString, ReceivedBuffer.Length, _
                BitConverter.ToString(ReceivedBuffer))
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only the first call closes the connection and raises Disconnected; later calls return at
    ''' once.
    ''' </summary>
    Public Sub FarEndDisconnect()
        If HasDisconnected Then Exit Sub

        HasDisconnected = True

        Me.close()
        RaiseEvent Disconnected(Me)
    End Sub

#Region "SendData"
    Public Sub sendData(ByVal data As String)
        ' ASCII encoding turns any character outside that range into a question mark.
        sendData(System.Text.Encoding.ASCII.GetBytes(data))
    End Sub

    ''' <summary>
    ''' Sends a 4-byte big-endian length and then the bytes, the format stripPacketLength reads; for
    ''' example a 300-byte array goes out as 00 00 01 2C followed by the 300 bytes.
    ''' </summary>
    Public Sub sendData(ByVal data As Byte())
        ' A Static local in an instance method exists once per instance, so sends on different
        ' clients do not block each other.
        Static SendLock As New Object
        If NetStrm Is Nothing Then Throw New ApplicationException("Not connected")

        Dim byPacketLength() As Byte

        ' Only allow 1 thread to send data at a time
        SyncLock (SendLock)
            byPacketLength = BitConverter.GetBytes(CUInt(data.Length))
            If BitConverter.IsLittleEndian Then Array.Reverse(byPacketLength)

            Dim ms As New IO.MemoryStream
            Try
                ms.Write(byPacketLength, 0, byPacketLength.Length)
                ms.Write(data, 0, data.Length)

                ' Only IOExceptions wrapping SocketError.WouldBlock are retried, 250 ms apart, and
                ' the tenth such failure is rethrown; every other failure leaves at once.
                For Iteration As Integer = 1 To 10
                    Try
                        NetStrm.Write(ms.ToArray, 0, CInt(ms.Length))
                        Exit For
                    Catch ex As IO.IOException
                        Log.WriteWarning("{0} - SendData - attempt {1} - {2}", Me.ToString, Iteration, ex.Message)

                        If ex.InnerException IsNot Nothing Then
                            Dim socketEx As SocketException = TryCast(ex.InnerException, SocketException)
                            If socketEx IsNot Nothing Then
                                Select Case socketEx.SocketErrorCode
                                    Case SocketError.WouldBlock
                                        ' It's a case of the port being busy to fluctuations in the network - try again
                                        If Iteration = 10 Then Throw
                                    Case Else
                                        Throw
                                End Select
                            Else
                                Throw
                            End If
                        Else
                            Throw
                        End If

                        ' If we get an Io exception, it has buffered the data (by the looks of it)
                        ' So need to just delay before allowing the next bit of data to be sent down
                        Thread.Sleep(250)
                    End Try
                Next
            Finally
                If ms IsNot Nothing Then
                    ms.Dispose()
                End If
            End Try
            NetStrm.Flush()
        End SyncLock
    End Sub


#End Region


    Public Overrides Function ToString() As String
        ' Used as the prefix of every log line this class writes.
        Return "Binary client " & Me.RemoteEndPoint.ToString
    End Function

End Class
