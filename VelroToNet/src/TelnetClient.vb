''' <summary>
''' A scripted Telnet session: connect, wait for text, send lines. Option negotiation is refused (DO → WONT,
''' WILL → DONT) and removed from the text. SessionLog holds all text received. Waits throw TimeoutException
''' after Timeout seconds.
''' </summary>
Public Class TelnetClient
    Private Const IAC As Byte = 255, DONT As Byte = 254, [DO] As Byte = 253, WONT As Byte = 252, WILL As Byte = 251, SB As Byte = 250, SE As Byte = 240

    Private ReadOnly _endPoint As IPEndPoint
    Private _socket As Socket
    Private ReadOnly _sessionLog As New StringBuilder()
    Private _unmatched As String = ""  ' received text after the last match
    Private _inSubnegotiation As Boolean

    ''' <summary>Wait and connect timeout in seconds.</summary>
    Public Property Timeout As Integer

    Public Sub New(address As IPAddress, port As Integer, timeout As Integer)
        _endPoint = New IPEndPoint(address, port)
        Me.Timeout = timeout
    End Sub

    Public ReadOnly Property SessionLog As String
        Get
            Return _sessionLog.ToString()
        End Get
    End Property

    Public Sub ClearSessionLog()
        _sessionLog.Length = 0
    End Sub

    Public Sub Connect()
        _socket = New Socket(_endPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        Dim result As IAsyncResult = _socket.BeginConnect(_endPoint, Nothing, Nothing)
        If Not result.AsyncWaitHandle.WaitOne(Timeout * 1000) Then
            _socket.Close()
            Throw New TimeoutException(String.Format("Connecting to {0} timed out", _endPoint))
        End If
        _socket.EndConnect(result)
    End Sub

    Public Sub Disconnect()
        If _socket IsNot Nothing Then _socket.Close()
    End Sub

    Public Sub SendMessage(text As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(text & vbCrLf)
        _socket.Send(data)
    End Sub

    Public Sub WaitAndSend(waitFor As String, text As String)
        Me.WaitFor(waitFor)
        SendMessage(text)
    End Sub

    Public Sub SendAndWait(text As String, waitFor As String, Optional lineEnd As String = vbCrLf)
        _socket.Send(Encoding.ASCII.GetBytes(text & lineEnd))
        Me.WaitFor(waitFor)
    End Sub

    ''' <summary>Waits until one of the patterns arrives and returns its index (the earliest in the text wins).</summary>
    Public Function WaitFor(ParamArray patterns() As String) As Integer
        Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(Timeout)
        Do
            Dim best As Integer = -1, bestPos As Integer = Integer.MaxValue
            For i As Integer = 0 To patterns.Length - 1
                Dim pos As Integer = _unmatched.IndexOf(patterns(i), StringComparison.Ordinal)
                If pos >= 0 AndAlso pos < bestPos Then best = i : bestPos = pos
            Next
            If best >= 0 Then
                _unmatched = _unmatched.Substring(bestPos + patterns(best).Length)
                Return best
            End If
            Dim remaining As Double = (deadline - DateTime.UtcNow).TotalMilliseconds
            If remaining <= 0 OrElse Not _socket.Poll(CInt(Math.Min(remaining * 1000, Integer.MaxValue)), SelectMode.SelectRead) Then
                Throw New TimeoutException(String.Format("Waiting for '{0}' from {1} timed out", String.Join("' or '", patterns), _endPoint))
            End If
            Dim buffer(4095) As Byte
            Dim count As Integer = _socket.Receive(buffer)
            If count = 0 Then Throw New IO.IOException(String.Format("{0} closed the connection", _endPoint))
            Dim text As String = Decode(buffer, count)
            _sessionLog.Append(text)
            _unmatched &= text
        Loop
    End Function

    ''' <summary>The text between the first start and the following end in SessionLog, or defaultValue.</summary>
    Public Function FindStringBetween(start As String, [end] As String, defaultValue As String) As String
        Dim log As String = SessionLog
        Dim s As Integer = log.IndexOf(start, StringComparison.Ordinal)
        If s < 0 Then Return defaultValue
        s += start.Length
        Dim e As Integer = log.IndexOf([end], s, StringComparison.Ordinal)
        If e < 0 Then Return defaultValue
        Return log.Substring(s, e - s)
    End Function

    ''' <summary>Removes Telnet commands from the data, refusing every option offered or asked for.</summary>
    Private Function Decode(buffer As Byte(), count As Integer) As String
        Dim text As New StringBuilder()
        Dim i As Integer = 0
        While i < count
            Dim b As Byte = buffer(i)
            If b = IAC AndAlso i + 1 < count Then
                Dim command As Byte = buffer(i + 1)
                If command = IAC Then
                    If Not _inSubnegotiation Then text.Append(ChrW(IAC))
                    i += 2
                ElseIf command >= WILL AndAlso command <= DONT AndAlso i + 2 < count Then
                    If command = [DO] Then _socket.Send(New Byte() {IAC, WONT, buffer(i + 2)})
                    If command = WILL Then _socket.Send(New Byte() {IAC, DONT, buffer(i + 2)})
                    i += 3
                Else
                    If command = SB Then _inSubnegotiation = True
                    If command = SE Then _inSubnegotiation = False
                    i += 2
                End If
            Else
                If Not _inSubnegotiation Then text.Append(ChrW(b))
                i += 1
            End If
        End While
        Return text.ToString()
    End Function
End Class
