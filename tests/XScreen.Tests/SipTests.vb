Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports VelroTo.SIP

' 005 VelroTo.SIP: the transaction layer over UDP on 127.0.0.1 against a small UAS.
Public Class SipTests

    Private Const Sdp As String = "v=0" & vbCrLf & "o=- 1 1 IN IP4 127.0.0.1" & vbCrLf & "s=-" & vbCrLf & "c=IN IP4 127.0.0.1" & vbCrLf & "t=0 0" & vbCrLf & "m=audio 5070 RTP/AVP 0" & vbCrLf

    ''' <summary>
    ''' A UAS on 127.0.0.1 (RFC 3261 §8.2.6): an INVITE gets 100 Trying, then (reliable) 183 awaiting
    ''' PRACK, then the final answer; PRACK and BYE get 200 OK. Every received message is kept.
    ''' </summary>
    Private Class Uas
        Implements IDisposable
        Public ReadOnly Received As New BlockingCollection(Of String)
        Private ReadOnly _socket As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Private _invite As String

        Public Sub New(finalStatus As String, reliable183 As Boolean)
            Dim loopThread As New Thread(
                Sub()
                    Try
                        Do
                            Dim from As IPEndPoint = Nothing
                            Dim message = System.Text.Encoding.UTF8.GetString(_socket.Receive(from))
                            Received.Add(message)
                            Select Case message.Substring(0, message.IndexOf(" "c))
                                Case "INVITE"
                                    _invite = message
                                    Reply(message, "100 Trying", from, "")
                                    If reliable183 Then Reply(message, "183 Session Progress", from, "Require: 100rel" & vbCrLf & "RSeq: 1" & vbCrLf) Else Reply(message, finalStatus, from, "")
                                Case "PRACK"
                                    Reply(message, "200 OK", from, "")
                                    Reply(_invite, finalStatus, from, "")
                                Case "BYE"
                                    Reply(message, "200 OK", from, "")
                            End Select
                        Loop
                    Catch ex As Exception ' closed
                    End Try
                End Sub) With {.IsBackground = True}
            loopThread.Start()
        End Sub

        Public ReadOnly Property EndPoint As IPEndPoint
            Get
                Return CType(_socket.Client.LocalEndPoint, IPEndPoint)
            End Get
        End Property

        ''' <summary>Copies Via, From, To, Call-ID and CSeq; past 100 the To gets our tag, a Contact, and a 2xx to INVITE an SDP body.</summary>
        Private Sub Reply(request As String, status As String, destination As IPEndPoint, extra As String)
            Dim lines = request.Split({vbCrLf}, StringSplitOptions.None)
            Dim headers = String.Concat(lines.Where(Function(l) l.StartsWith("Via:") OrElse l.StartsWith("From:") OrElse l.StartsWith("Call-ID:") OrElse l.StartsWith("CSeq:")).Select(Function(l) l & vbCrLf))
            Dim toLine = lines.First(Function(l) l.StartsWith("To:"))
            Dim body = ""
            If Not status.StartsWith("100") Then
                If Not toLine.Contains("tag=") Then toLine &= ";tag=uas1"
                extra &= "Contact: <sip:uas@" & EndPoint.ToString() & ">" & vbCrLf
                If status.StartsWith("200") AndAlso request.StartsWith("INVITE") Then body = Sdp : extra &= "Content-Type: application/sdp" & vbCrLf
            End If
            Dim data = System.Text.Encoding.UTF8.GetBytes("SIP/2.0 " & status & vbCrLf & headers & toLine & vbCrLf & extra & "Content-Length: " & body.Length & vbCrLf & vbCrLf & body)
            _socket.Send(data, data.Length, destination)
        End Sub

        Public Function NextMessage(method As String) As String
            Dim message As String = Nothing
            While Received.TryTake(message, 5000)
                If message.StartsWith(method & " ") Then Return message
            End While
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _socket.Close()
        End Sub
    End Class

    Private Shared Function FreePort() As Integer
        Using probe As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Return CType(probe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    Private Shared Function Invite(localPort As Integer, remote As IPEndPoint) As SIPInviteRequest
        Return SIPRequest.GetRequest("INVITE sip:uas@" & remote.ToString() & " SIP/2.0" & vbCrLf &
            "Via: SIP/2.0/UDP 127.0.0.1:" & localPort & ";branch=z9hG4bK" & Guid.NewGuid().ToString("N") & ";rport" & vbCrLf &
            "From: <sip:uac@127.0.0.1>;tag=uac1" & vbCrLf & "To: <sip:uas@127.0.0.1>" & vbCrLf &
            "Call-ID: " & Guid.NewGuid().ToString() & vbCrLf & "CSeq: 1 INVITE" & vbCrLf &
            "Contact: <sip:uac@127.0.0.1:" & localPort & ">" & vbCrLf & "Content-Type: application/sdp" & vbCrLf & vbCrLf & Sdp, remote)
    End Function

    <Fact>
    Public Sub RequestArrivingOverUdpRaisesRequestReceived()
        Dim port = FreePort()
        Dim layer As New SIPTransactionLayer(port)
        Dim received As RequestReceivedEventArgs = Nothing
        Dim raised As New ManualResetEventSlim()
        AddHandler layer.RequestReceived, Sub(s, e)
                                              received = e
                                              raised.Set()
                                          End Sub
        Try
            Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                Dim data = System.Text.Encoding.UTF8.GetBytes("OPTIONS sip:uas@127.0.0.1 SIP/2.0" & vbCrLf & "v: SIP/2.0/UDP 127.0.0.1:5099;branch=z9hG4bK77" & vbCrLf &
                                                       "i: abc@127.0.0.1" & vbCrLf & "CSeq: 7 OPTIONS" & vbCrLf & vbCrLf)
                peer.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, port))
                Assert.True(raised.Wait(5000))
                Assert.Equal(CType(peer.Client.LocalEndPoint, IPEndPoint).Port, received.EndPoint.Port)
            End Using
        Finally
            layer.Close()
        End Try
        Assert.Equal(SIPRequest.RequestMethod.Options, received.Request.Method)
        Assert.Equal("abc@127.0.0.1", received.Request.CallIdHeader.Value)
        Assert.Equal("z9hG4bK77", received.Request.FirstVia.Branch)
    End Sub

    <Fact>
    Public Sub InviteIsPrackedAnsweredAckedAndEndedWithBye()
        Dim port = FreePort()
        Dim layer As New SIPTransactionLayer(port)
        Using uas As New Uas("200 OK", True)
            Try
                Dim request = Invite(port, uas.EndPoint)
                Dim session As New SIPSession(request)
                layer.AddSession(session)
                Assert.Equal(200, layer.CreateClientTransaction().SendRequest(request.A, False, request).StatusCode)

                Dim prack = SIPRequest.GetRequest(uas.NextMessage("PRACK"), Nothing)
                Assert.Equal("1 1 INVITE", prack.GetHeader("RAck").Value)
                Assert.Equal("2 PRACK", prack.CSeqHeader.Value)
                Dim ack = SIPRequest.GetRequest(uas.NextMessage("ACK"), Nothing)
                Assert.Equal("sip:uas@" & uas.EndPoint.ToString(), ack.RequestUri)
                Assert.Equal("1 ACK", ack.CSeqHeader.Value)
                Assert.Equal("uas1", ack.ToHeader.Tag)
                Assert.NotEqual(request.FirstVia.Branch, ack.FirstVia.Branch)

                Dim dialog = session.Dialogs(0)
                Assert.Equal(SIPDialog.DialogState.established, dialog.State)
                Assert.Contains("m=audio 5070", session.RemoteSDPBody)
                Dim bye = SIPRequest.GetRequest("BYE " & dialog.TargetUri & " SIP/2.0" & vbCrLf & "Via: SIP/2.0/UDP 127.0.0.1:" & port & ";branch=z9hG4bKbye" & Guid.NewGuid().ToString("N") & vbCrLf &
                    "From: " & dialog.LocalRecipient.Value & vbCrLf & "To: " & dialog.RemoteRecipient.Value & vbCrLf & "Call-ID: " & dialog.CallId & vbCrLf & "CSeq: 3 BYE" & vbCrLf & vbCrLf, uas.EndPoint)
                Assert.Equal(200, layer.CreateClientTransaction().SendRequest(uas.EndPoint, False, bye).StatusCode)
                Assert.Contains("To: <sip:uas@127.0.0.1>;tag=uas1", uas.NextMessage("BYE"))
            Finally
                layer.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub BusyInviteIsAckedInItsTransactionAndCancelsTheSession()
        Dim port = FreePort()
        Dim layer As New SIPTransactionLayer(port)
        Using uas As New Uas("486 Busy Here", False)
            Try
                Dim request = Invite(port, uas.EndPoint)
                Dim session As New SIPSession(request)
                Dim cancelled As New ManualResetEventSlim()
                AddHandler session.SessionCancelled, Sub(s, e) cancelled.Set()
                layer.AddSession(session)
                Dim transaction = layer.CreateClientTransaction()
                Assert.Equal(486, transaction.SendRequest(request.A, False, request).StatusCode)
                Assert.Equal(SIPTransaction.TransactionState.Completed, transaction.State)

                Dim ack = SIPRequest.GetRequest(uas.NextMessage("ACK"), Nothing)
                Assert.IsType(Of SIPAckRequest)(ack)
                Assert.Equal(request.RequestUri, ack.RequestUri)
                Assert.Equal(request.FirstVia.Branch, ack.FirstVia.Branch)
                Assert.Equal("1 ACK", ack.CSeqHeader.Value)
                Assert.Equal("uas1", ack.ToHeader.Tag)
                Assert.True(cancelled.Wait(5000))
            Finally
                layer.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MessagesParseAndBuild()
        Dim response As New SIPResponse("SIP/2.0 180 Ringing" & vbCrLf & "v: SIP/2.0/UDP 10.0.0.1:5070;branch=z9hG4bKa1;rport, SIP/2.0/UDP 10.0.0.2;branch=old" & vbCrLf &
                                        "t: ""Bob"" <sip:bob@x;transport=udp>;tag=b1" & vbCrLf & "CSeq:  12   INVITE" & vbCrLf & "Record-Route: <sip:p1;lr>, <sip:p2;lr>" & vbCrLf & vbCrLf, Nothing)
        Assert.Equal(SIPResponse.ResponseStatusCodes.Ringing, CType(response.StatusCode, SIPResponse.ResponseStatusCodes))
        Assert.Equal("z9hG4bKa1", response.FirstVia.Branch)
        Assert.True(response.FirstVia.IsBranchMagic)
        Assert.False(response.Headers.OfType(Of SIPViaHeader)().Last().IsBranchMagic)
        Assert.Equal(New IPEndPoint(IPAddress.Parse("10.0.0.1"), 5070), response.FirstVia.EndPoint)
        Assert.Equal(5060, response.Headers.OfType(Of SIPViaHeader)().Last().EndPoint.Port)
        Assert.Equal(12, response.CSeqHeader.Sequence)
        Assert.Equal("INVITE", response.CSeqHeader.Method)
        Assert.Equal(2, response.RecordRouteHeaders.Count)
        Assert.Equal("sip:bob@x;transport=udp", response.ToHeader.Uri)
        response.ToHeader.Tag = "b2"
        Assert.Equal("""Bob"" <sip:bob@x;transport=udp>;tag=b2", response.ToHeader.Value)
        Assert.Contains("Content-Length: 0" & vbCrLf & vbCrLf, response.GetMessage())
        Assert.IsType(Of SIPReinviteRequest)(SIPRequest.GetRequest("INVITE sip:a SIP/2.0" & vbCrLf & "To: <sip:a>;tag=t" & vbCrLf & vbCrLf, Nothing))
    End Sub
End Class
