''' <summary>
''' A SIP transaction (RFC 3261 §17). A client transaction sends its request with SendRequest; the
''' transaction layer hands it the matching responses through SignalResponseReceived.
''' </summary>
Public Class SIPTransaction
    Public Enum TransactionState
        Trying
        Proceeding
        Completed
        Terminated
        Timedout
    End Enum

    ''' <summary>RFC 3261 timer values, ms: T1 is the first retransmit interval, T2 its cap for non-INVITE requests.</summary>
    Private Const T1 As Integer = 500, T2 As Integer = 4000

    Private ReadOnly _transport As SIPTransportUDP
    Private ReadOnly _finished As New ManualResetEvent(False)
    Private _state As TransactionState

    Public Property Request As SIPRequest
    Public Property LastResponse As SIPResponse
    Public Property Destination As IPEndPoint
    Public Property StateChangedTime As DateTime

    Public Property State As TransactionState
        Get
            Return _state
        End Get
        Private Set(newState As TransactionState)
            _state = newState
            StateChangedTime = Now
        End Set
    End Property

    Public Sub New(transport As SIPTransportUDP)
        _transport = transport
        State = TransactionState.Trying
    End Sub

    Public Sub New(transport As SIPTransportUDP, request As SIPRequest, initialState As TransactionState)
        _transport = transport
        Me.Request = request
        State = initialState
    End Sub

    ''' <summary>
    ''' Sends the request and blocks until a final response, which is returned. Over an unreliable
    ''' transport the request is repeated from T1, doubling (capped at T2 for non-INVITE), and an
    ''' INVITE stops repeating once a provisional response came. Without a response in 64*T1
    ''' (timers B/F; an INVITE in Proceeding waits on) the state becomes Timedout and Nothing is
    ''' returned; Abort also returns Nothing.
    ''' </summary>
    Public Function SendRequest(destination As IPEndPoint, reliableTransport As Boolean, request As SIPRequest) As SIPResponse
        Me.Request = request
        Me.Destination = destination
        request.SentTo = destination
        Dim data = Encoding.UTF8.GetBytes(request.GetMessage())
        Dim isInvite = request.Method = SIPRequest.RequestMethod.Invite
        Dim interval = T1, timeout = Now.AddMilliseconds(64 * T1)
        SIPClient.Log.WriteVerbose("SIPTransaction - sending {0} to {1}", Me, destination)
        _transport.SendPacket(data, destination)
        Do
            If _finished.WaitOne(interval) Then Exit Do
            Dim proceeding = State = TransactionState.Proceeding
            If isInvite AndAlso proceeding Then Continue Do
            If Now > timeout Then
                State = TransactionState.Timedout
                Return Nothing
            End If
            If Not reliableTransport Then _transport.SendPacket(data, destination)
            interval = If(proceeding, T2, If(isInvite, interval * 2, Math.Min(interval * 2, T2)))
        Loop
        If LastResponse IsNot Nothing AndAlso LastResponse.StatusCode >= 200 Then Return LastResponse
        Return Nothing
    End Function

    ''' <summary>A provisional response moves Trying to Proceeding; a final one ends the wait (2xx to an INVITE: Terminated, else Completed).</summary>
    Public Sub SignalResponseReceived(response As SIPResponse)
        LastResponse = response
        If response.StatusCode < 200 Then
            If State = TransactionState.Trying Then State = TransactionState.Proceeding
        Else
            State = If(Request.Method = SIPRequest.RequestMethod.Invite AndAlso response.StatusCode < 300, TransactionState.Terminated, TransactionState.Completed)
            _finished.Set()
        End If
    End Sub

    Public Sub Abort()
        State = TransactionState.Terminated
        _finished.Set()
    End Sub

    Public Overrides Function ToString() As String
        If Request Is Nothing OrElse Request.FirstVia Is Nothing Then Return "SIPTransaction " & State.ToString()
        Return String.Format("SIPTransaction {0} {1}", Request.CSeqHeader?.Value, Request.FirstVia.Branch)
    End Function
End Class
