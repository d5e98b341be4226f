' Stand-in for the PhoneBOX audio engine: AudioDeviceHandset, a SIP phone position (the engine's own
' user agent, UDP). An INVITE is answered with the best codec of SupportedCodec and a free RTP port,
' and the call is then played like any device's (RTP received and recorded); BYE ends it and raises
' HangUp. Its SIP address is the stand-in's own configuration: the environment variable
' PHONEBOX_HANDSET_SIP as "address:port", else 0.0.0.0:5060.
Imports System.Text.RegularExpressions

''' <summary>A SIP handset position: the handset's current call (its SDP offer), the codecs it takes and the address it is reached on from outside.</summary>
Public Class AudioDeviceHandset
    Inherits AudioDevice

    Public Class HandsetCall
        Public Property RemoteSDPBody As String
    End Class

    ''' <summary>A SIP call as the engine plays it; it has no call record of the program.</summary>
    Private Class SipCall
        Implements ISession
        Public Event SessionCancelled As EventHandler Implements ISession.SessionCancelled
        Public Event SessionEnded As EventHandler Implements ISession.SessionEnded
        Public Event SessionUnheld As EventHandler Implements ISession.SessionUnheld
        Public ReadOnly Property Received As Boolean = True Implements ISession.Received
        Public ReadOnly Property Jitter As TimeSpan Implements ISession.Jitter
        Public Property LocalAudioEndpoint As IPEndPoint Implements ISession.LocalAudioEndpoint
        Public ReadOnly Property PhonecallRecordGuid As Guid Implements ISession.PhonecallRecordGuid
        Public ReadOnly Property PhonecallSessionGuid As Guid = Guid.NewGuid() Implements ISession.PhonecallSessionGuid
    End Class

    Private ReadOnly _Sip As UdpClient
    Private ReadOnly _Calls As New Dictionary(Of String, SipCall)

    Public Sub New(name As String, folder As String, supportedCodec As List(Of CodecDefinition.Codecs), externalIp As IPAddress)
        MyBase.New(name, folder, 16, 8000, 1)
        Me.SupportedCodec = supportedCodec
        Me.ExternalIp = externalIp
        Dim setting As String = Environment.GetEnvironmentVariable("PHONEBOX_HANDSET_SIP")
        Dim at As Integer = If(setting, "").LastIndexOf(":"c)
        Dim local As New IPEndPoint(IPAddress.Any, 5060)
        If at > 0 Then local = New IPEndPoint(IPAddress.Parse(setting.Substring(0, at)), CInt(setting.Substring(at + 1)))
        Try
            _Sip = New UdpClient(local)
        Catch ex As SocketException
            Trace.WriteLine(String.Format("{0}: no SIP on {1} - {2}", Me, local, ex.Message))
            SetAvailable(False)
            Return
        End Try
        Dim listener As New Thread(AddressOf Listen) With {.IsBackground = True, .Name = "SIP " & local.ToString()}
        listener.Start()
    End Sub

    Public ReadOnly Property HandsetSession As New HandsetCall
    Public ReadOnly Property SupportedCodec As List(Of CodecDefinition.Codecs)
    Public ReadOnly Property ExternalIp As IPAddress

    Private Sub Listen()
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        Try
            Do
                Dim message As String = Text.Encoding.UTF8.GetString(_Sip.Receive(from))
                If message.StartsWith("SIP/2.0") OrElse Not message.Contains(" SIP/2.0") Then Continue Do ' responses and keep-alives
                Dim body As String = message.Substring(message.IndexOf(vbCrLf & vbCrLf) + 4)
                Dim callId As String = Regex.Match(message, "^(Call-ID|i):\s*(.*?)\r$", RegexOptions.Multiline).Groups(2).Value
                Select Case message.Substring(0, message.IndexOf(" "c))
                    Case "INVITE" : Answer(message, body, callId, from)
                    Case "ACK"
                    Case "BYE"
                        Reply(message, "200 OK", "", from)
                        Dim ended As SipCall = Nothing
                        SyncLock _Calls
                            If _Calls.TryGetValue(callId, ended) Then _Calls.Remove(callId)
                        End SyncLock
                        If ended IsNot Nothing Then
                            StopAudio(ended.PhonecallSessionGuid)
                            OnHangUp(ended.PhonecallSessionGuid)
                        End If
                    Case Else : Reply(message, "200 OK", "", from)
                End Select
            Loop
        Catch ex As ObjectDisposedException
        Catch ex As SocketException
        End Try
    End Sub

    ''' <summary>Takes the offer's best codec of SupportedCodec (488 when there is none) and answers with a free RTP port beside the SIP address.</summary>
    Private Sub Answer(invite As String, offer As String, callId As String, from As IPEndPoint)
        Dim codec As CodecDefinition
        Try
            codec = CodecDefinition.BestFit(offer, SupportedCodec)
        Catch ex As FormatException
            codec = Nothing
        End Try
        If codec Is Nothing OrElse codec.Codec = CodecDefinition.Codecs.NonImplementedCodec OrElse codec.Codec = CodecDefinition.Codecs.DTMF Then
            Reply(invite, "488 Not Acceptable Here", "", from)
            Return
        End If
        HandsetSession.RemoteSDPBody = offer
        Dim local As IPEndPoint = CType(_Sip.Client.LocalEndPoint, IPEndPoint)
        Dim advertised As IPAddress = If(ExternalIp, If(local.Address.Equals(IPAddress.Any), IPAddress.Loopback, local.Address))
        Dim media As New SipCall()
        Using probe As New UdpClient(New IPEndPoint(local.Address, 0))
            media.LocalAudioEndpoint = New IPEndPoint(local.Address, CType(probe.Client.LocalEndPoint, IPEndPoint).Port)
        End Using
        Dim payload As Match = Regex.Match(offer, "a=rtpmap:(\d+) " & Regex.Escape(codec.GetCodec()), RegexOptions.IgnoreCase)
        Dim payloadType As String = If(payload.Success, payload.Groups(1).Value, CStr(CInt([Enum].Parse(GetType(RTPAVPProfile), codec.GetCodec().Split("/"c)(0)))))
        SyncLock _Calls
            _Calls(callId) = media
        End SyncLock
        StartAudio(media)
        Reply(invite, "200 OK", String.Format("v=0{0}o=- 1 1 IN IP4 {1}{0}s=-{0}c=IN IP4 {1}{0}t=0 0{0}m=audio {2} RTP/AVP {3}{0}a=rtpmap:{3} {4}{0}",
                                              vbCrLf, advertised, media.LocalAudioEndpoint.Port, payloadType, codec.GetCodec()), from)
    End Sub

    ''' <summary>Copies Via, From, To (tagged), Call-ID and CSeq of the request; a body is an SDP answer.</summary>
    Private Sub Reply(request As String, status As String, body As String, destination As IPEndPoint)
        Dim reply As New Text.StringBuilder("SIP/2.0 " & status & vbCrLf)
        For Each line As String In request.Substring(0, request.IndexOf(vbCrLf & vbCrLf)).Split({vbCrLf}, StringSplitOptions.None).Skip(1)
            Dim name As String = line.Split(":"c)(0).Trim().ToLowerInvariant()
            If name = "to" OrElse name = "t" Then
                reply.Append(line & If(line.Contains("tag="), "", ";tag=" & GetHashCode().ToString("x"))).Append(vbCrLf)
            ElseIf {"via", "v", "from", "f", "call-id", "i", "cseq"}.Contains(name) Then
                reply.Append(line).Append(vbCrLf)
            End If
        Next
        reply.AppendFormat("Contact: <sip:handset@{0}>{1}", _Sip.Client.LocalEndPoint, vbCrLf)
        If body <> "" Then reply.Append("Content-Type: application/sdp" & vbCrLf)
        reply.AppendFormat("Content-Length: {0}{1}{1}{2}", body.Length, vbCrLf, body)
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes(reply.ToString())
        _Sip.Send(data, data.Length, destination)
    End Sub

    Public Overrides Sub Dispose()
        If _Sip IsNot Nothing Then _Sip.Close()
        MyBase.Dispose()
    End Sub
End Class
