''' <summary>
''' What requests and responses share (RFC 3261 §7): header list, body, typed header lookups and
''' the text form.
''' </summary>
Public MustInherit Class SIPMessage
    Public ReadOnly Property Headers As New List(Of SIPHeader)
    Public Property Body As String = ""

    Protected MustOverride ReadOnly Property StartLine As String

    Public Function GetHeader(name As String) As SIPHeader
        Return Headers.FirstOrDefault(Function(h) String.Equals(h.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public ReadOnly Property FirstVia As SIPViaHeader
        Get
            Return Headers.OfType(Of SIPViaHeader)().FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property CSeqHeader As SIPCSeqHeader
        Get
            Return TryCast(GetHeader("CSeq"), SIPCSeqHeader)
        End Get
    End Property

    Public ReadOnly Property CallIdHeader As SIPHeader
        Get
            Return GetHeader("Call-ID")
        End Get
    End Property

    Public ReadOnly Property FromHeader As SIPAddressHeader
        Get
            Return TryCast(GetHeader("From"), SIPAddressHeader)
        End Get
    End Property

    Public ReadOnly Property ToHeader As SIPAddressHeader
        Get
            Return TryCast(GetHeader("To"), SIPAddressHeader)
        End Get
    End Property

    Public ReadOnly Property ContactHeader As SIPAddressHeader
        Get
            Return TryCast(GetHeader("Contact"), SIPAddressHeader)
        End Get
    End Property

    ''' <summary>The media type without parameters, or Nothing without a Content-Type.</summary>
    Public ReadOnly Property ContentType As String
        Get
            Dim header = GetHeader("Content-Type")
            Return If(header Is Nothing, Nothing, header.Value.Split(";"c)(0).Trim())
        End Get
    End Property

    ''' <summary>A new list each time, in message order.</summary>
    Public ReadOnly Property RecordRouteHeaders As List(Of SIPHeader)
        Get
            Return Headers.Where(Function(h) String.Equals(h.Name, "Record-Route", StringComparison.OrdinalIgnoreCase)).ToList()
        End Get
    End Property

    ''' <summary>The message text; Content-Length is always written from the body.</summary>
    Public Function GetMessage() As String
        Dim text As New StringBuilder(StartLine & ControlChars.CrLf)
        For Each header In Headers
            If Not String.Equals(header.Name, "Content-Length", StringComparison.OrdinalIgnoreCase) Then text.Append(header.ToString() & ControlChars.CrLf)
        Next
        text.Append("Content-Length: " & Encoding.UTF8.GetByteCount(Body) & ControlChars.CrLf & ControlChars.CrLf)
        Return text.Append(Body).ToString()
    End Function

    Protected Sub AddHeader(name As String, value As String)
        Headers.Add(SIPHeader.Create(name, value))
    End Sub

    ''' <summary>
    ''' Reads headers and body from message text and returns the start line. Folded lines are
    ''' joined, compact names expanded, and Via/Route/Record-Route lists split into one header each.
    ''' </summary>
    Protected Function Load(data As String) As String
        data = data.Replace(ControlChars.CrLf, ControlChars.Lf)
        Dim blank = data.IndexOf(ControlChars.Lf & ControlChars.Lf, StringComparison.Ordinal)
        If blank >= 0 Then Body = data.Substring(blank + 2).Replace(ControlChars.Lf, ControlChars.CrLf) Else blank = data.Length
        Dim lines = data.Substring(0, blank).Replace(ControlChars.Lf & " ", " ").Replace(ControlChars.Lf & ControlChars.Tab, " ").Split(ControlChars.Lf)
        For Each line In lines.Skip(1)
            Dim colon = line.IndexOf(":"c)
            If colon <= 0 Then Continue For
            Dim name = line.Substring(0, colon).Trim()
            Dim value = line.Substring(colon + 1).Trim()
            Select Case name.ToLowerInvariant()
                Case "v" : name = "Via"
                Case "f" : name = "From"
                Case "t" : name = "To"
                Case "i" : name = "Call-ID"
                Case "m" : name = "Contact"
                Case "l" : name = "Content-Length"
                Case "c" : name = "Content-Type"
                Case "k" : name = "Supported"
            End Select
            Select Case name.ToLowerInvariant()
                Case "via", "route", "record-route"
                    For Each item In SplitList(value)
                        AddHeader(name, item)
                    Next
                Case Else
                    AddHeader(name, value)
            End Select
        Next
        Return lines(0).Trim()
    End Function

    ''' <summary>Splits a header list at commas that are outside &lt;&gt; and quotes.</summary>
    Private Shared Function SplitList(value As String) As List(Of String)
        Dim items As New List(Of String), start = 0, depth = 0, quoted = False
        For i = 0 To value.Length - 1
            Select Case value(i)
                Case """"c : quoted = Not quoted
                Case "<"c : depth += 1
                Case ">"c : depth -= 1
                Case ","c
                    If depth = 0 AndAlso Not quoted Then items.Add(value.Substring(start, i - start).Trim()) : start = i + 1
            End Select
        Next
        items.Add(value.Substring(start).Trim())
        Return items
    End Function
End Class

Public Class SIPRequest
    Inherits SIPMessage

    Public Enum RequestMethod
        Unknown
        Invite
        Ack
        Bye
        Cancel
        Options
        Register
        Prack
    End Enum

    Private _methodName As String

    Public Property RequestUri As String
    ''' <summary>Where a client transaction last sent this request.</summary>
    Public Property SentTo As IPEndPoint

    Friend Sub New()
    End Sub

    Friend Sub New(methodName As String, requestUri As String)
        _methodName = methodName
        Me.RequestUri = requestUri
    End Sub

    Public ReadOnly Property Method As RequestMethod
        Get
            Dim result As RequestMethod
            If [Enum].TryParse(_methodName, True, result) Then Return result
            Return RequestMethod.Unknown
        End Get
    End Property

    Protected Overrides ReadOnly Property StartLine As String
        Get
            Return _methodName & " " & RequestUri & " SIP/2.0"
        End Get
    End Property

    ''' <summary>
    ''' Parses a request. INVITE gives SIPInviteRequest (A = the sender), or SIPReinviteRequest
    ''' when its To has a tag (inside a dialog, RFC 3261 §14); ACK and PRACK give their classes.
    ''' </summary>
    Public Shared Function GetRequest(data As String, from As IPEndPoint) As SIPRequest
        Dim parsed As New SIPRequest()
        Dim parts = parsed.Load(data).Split(" "c)
        Dim request = parsed
        Select Case parts(0).ToUpperInvariant()
            Case "INVITE"
                If String.IsNullOrEmpty(parsed.ToHeader?.Tag) Then request = New SIPInviteRequest() With {.A = from} Else request = New SIPReinviteRequest()
            Case "ACK" : request = New SIPAckRequest()
            Case "PRACK" : request = New SIPPrackRequest()
        End Select
        If request IsNot parsed Then
            request.Headers.AddRange(parsed.Headers)
            request.Body = parsed.Body
        End If
        request._methodName = parts(0)
        request.RequestUri = parts(1)
        Return request
    End Function

    ''' <summary>Via, Max-Forwards, Route (from a route set), From, To, Call-ID and CSeq of a new request.</summary>
    Protected Sub AddRequestHeaders(via As SIPHeader, routes As IEnumerable(Of SIPHeader), from As SIPHeader, [to] As SIPHeader, callId As String, cseq As String)
        Headers.Add(via)
        AddHeader("Max-Forwards", "70")
        For Each route In routes
            AddHeader("Route", route.Value)
        Next
        Headers.Add(from)
        Headers.Add([to])
        AddHeader("Call-ID", callId)
        AddHeader("CSeq", cseq)
    End Sub
End Class

Public Class SIPInviteRequest
    Inherits SIPRequest

    ''' <summary>The remote endpoint of the call: requests of its session go there.</summary>
    Public Property A As IPEndPoint

    Friend Sub New()
    End Sub
End Class

''' <summary>An INVITE inside an existing dialog.</summary>
Public Class SIPReinviteRequest
    Inherits SIPRequest

    Friend Sub New()
    End Sub
End Class

Public Class SIPAckRequest
    Inherits SIPRequest

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' ACK of a non-2xx final response (RFC 3261 §17.1.1.3): Request-URI, top Via, Route, From,
    ''' Call-ID and CSeq number of the original request; To (with its tag) from the response.
    ''' </summary>
    Public Sub New(original As SIPRequest, response As SIPResponse)
        MyBase.New("ACK", original.RequestUri)
        AddRequestHeaders(original.FirstVia, original.Headers.Where(Function(h) String.Equals(h.Name, "Route", StringComparison.OrdinalIgnoreCase)).ToList(),
                          original.FromHeader, response.ToHeader, original.CallIdHeader.Value, original.CSeqHeader.Sequence & " ACK")
    End Sub

    ''' <summary>
    ''' ACK of a 2xx (RFC 3261 §13.2.2.4): a new request in the dialog to its remote target, with
    ''' the INVITE's CSeq number.
    ''' </summary>
    Public Sub New(dialog As SIPDialog, response As SIPResponse, contact As SIPAddressHeader, protocol As SIPTransport.TransportProtocol, via As IPEndPoint, rport As Boolean)
        MyBase.New("ACK", dialog.TargetUri)
        AddRequestHeaders(New SIPViaHeader(protocol, via, rport), dialog.Routes, dialog.LocalRecipient, dialog.RemoteRecipient, dialog.CallId, response.CSeqHeader.Sequence & " ACK")
        If contact IsNot Nothing Then Headers.Add(contact)
    End Sub
End Class

''' <summary>PRACK (RFC 3262 §7.1); the sender adds the RAck header.</summary>
Public Class SIPPrackRequest
    Inherits SIPRequest

    Friend Sub New()
    End Sub

    ''' <summary>PRACK of a reliable provisional response to the transaction's request, sent to the response's Contact.</summary>
    Public Sub New(transaction As SIPTransaction, response As SIPResponse)
        MyBase.New("PRACK", If(response.ContactHeader?.Uri, transaction.Request.RequestUri))
        Dim original = transaction.Request
        Dim routes = response.RecordRouteHeaders
        routes.Reverse()
        AddRequestHeaders(New SIPViaHeader(SIPTransport.TransportProtocol.UDP, original.FirstVia.EndPoint, SIPHeader.GetParameter(original.FirstVia.Value, "rport") IsNot Nothing),
                          routes, original.FromHeader, response.ToHeader, original.CallIdHeader.Value, (original.CSeqHeader.Sequence + 1) & " PRACK")
    End Sub

    ''' <summary>PRACK inside the session's first dialog.</summary>
    Public Sub New(session As SIPSession, response As SIPResponse, protocol As SIPTransport.TransportProtocol, via As IPEndPoint, rport As Boolean)
        MyBase.New("PRACK", session.Dialogs(0).TargetUri)
        Dim dialog = session.Dialogs(0)
        Dim remote As New SIPAddressHeader("To", dialog.RemoteRecipient.Value) With {.Tag = response.ToHeader.Tag}
        AddRequestHeaders(New SIPViaHeader(protocol, via, rport), dialog.Routes, dialog.LocalRecipient, remote, dialog.CallId, dialog.NextLocalSequence() & " PRACK")
    End Sub
End Class

Public Class SIPResponse
    Inherits SIPMessage

    Public Enum ResponseStatusCodes
        Ringing = 180
        SessionProgress = 183
        Unauthorized = 401
        Not_Found = 404
        ProxyAuthenticationRequired = 407
        RequestTerminated = 487
        RequestPending = 491
    End Enum

    Public ReadOnly Property StatusCode As Integer
    Public ReadOnly Property ReasonPhrase As String
    Public ReadOnly Property ReceivedFrom As IPEndPoint

    ''' <summary>Parses "SIP/2.0 code reason" and the rest of the message.</summary>
    Public Sub New(data As String, receivedFrom As IPEndPoint)
        Dim parts = Load(data).Split(New Char() {" "c}, 3)
        StatusCode = CInt(parts(1))
        ReasonPhrase = If(parts.Length > 2, parts(2), "")
        Me.ReceivedFrom = receivedFrom
    End Sub

    Protected Overrides ReadOnly Property StartLine As String
        Get
            Return "SIP/2.0 " & StatusCode & " " & ReasonPhrase
        End Get
    End Property
End Class

''' <summary>A request answered with a failure; Message is "code reason".</summary>
Public Class ResponseException
    Inherits Exception

    Public ReadOnly Property Response As SIPResponse

    Public Sub New(response As SIPResponse)
        MyBase.New(response.StatusCode & " " & response.ReasonPhrase)
        Me.Response = response
    End Sub
End Class
