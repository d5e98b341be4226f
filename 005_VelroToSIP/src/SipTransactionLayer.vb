' Tracks SIP transactions and sessions on top of a UDP transport, with an optional TCP one.
' Incoming data is sorted into responses, requests or keep-alives. Requests are passed straight up
' through RequestReceived. Responses are matched to a transaction by Via branch and CSeq, and may
' then trigger a PRACK, an ACK, a ResponseReceived event and a thread-pool task that updates the
' matching session's first dialog. Transactions and sessions are kept in two lists, each guarded
' by its own lock, and a 3-second timer sends NAT keep-alives and prunes stale transactions.
Imports System.Net
Imports System.Threading
Imports VelroTo.Common


Friend Class SIPTransactionLayer

    ''' <summary>
    ''' Every read or change of this list outside the timer's snapshot happens under
    ''' _transactionsLock; entries leave it only through RemoveTransaction.
    ''' </summary>
    Private _transactions As New List(Of SIPTransaction)
    Private ReadOnly _transactionsLock As New Object
    Private ReadOnly _serverListenEndPoint As IPEndPoint
    ''' <summary>
    ''' Because these transport fields are WithEvents, assigning a new instance moves the Handles
    ''' subscriptions of the DataReceived handlers to it.
    ''' </summary>
    Private WithEvents _UdpTransport As SIPTransportUDP
    Private WithEvents _TcpTransport As SIPTransportTCP
    Public Event RequestReceived As EventHandler(Of RequestReceivedEventArgs)
    Public Event ResponseReceived As EventHandler(Of ResponseReceivedEventArgs)
    ''' <summary>
    ''' Ticks every 3000 ms; each tick drives both the keep-alive counter and transaction expiry.
    ''' </summary>
    Private WithEvents _Timer As New System.Timers.Timer(3000)
    ''' <summary>
    ''' Sessions registered through AddSession; guarded by _sessionsLock and searched by the
    ''' FindSession* methods.
    ''' </summary>
    Private _sessions As New List(Of SIPSession)
    Private ReadOnly _sessionsLock As New Object
    Private _localListeningPort As Integer


    ''' <summary>
    ''' The timer starts here, so keep-alive and expiry checks run from construction on.
    ''' </summary>
    Public Sub New(localPort As Integer)
        _localListeningPort = localPort
        _UdpTransport = New SIPTransportUDP(_localListeningPort)
        _Timer.Start()
    End Sub


    ''' <summary>
    ''' Closes both transports and builds a fresh UDP transport on the same port; a TCP transport is
    ''' closed but not replaced.
    ''' </summary>
    Public Sub Reset()
        If (_UdpTransport IsNot Nothing) Then
            _UdpTransport.Close()
        End If
        If (_TcpTransport IsNot Nothing) Then
            _TcpTransport.Close()
        End If
        _UdpTransport = New SIPTransportUDP(_localListeningPort)
    End Sub

    ''' <summary>
    ''' Reading reports only the UDP transport's state, while writing applies the value to both
    ''' transports.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return Me._UdpTransport.Enabled
        End Get
        Set(value As Boolean)
            Me._UdpTransport.Enabled = value
            If _TcpTransport IsNot Nothing Then
                _TcpTransport.Enabled = value
            End If
        End Set
    End Property


    Private _UdpKeepAliveEp As IPEndPoint
    ''' <summary>
    ''' When set, the timer sends a CRLF CRLF datagram to this endpoint at intervals.
    ''' </summary>
    Public Property UdpKeepAliveEp As IPEndPoint
        Get
            Return _UdpKeepAliveEp
        End Get
        Set(value As IPEndPoint)
            _UdpKeepAliveEp = value
        End Set
    End Property

    ''' <summary>
    ''' Client-side match: the response's top Via branch plus the CSeq method and number must all
    ''' equal the stored request's. The first match in list order wins. Throws if the response has
    ''' no Via at all.
    ''' </summary>
    Public Function Find(response As SIPResponse) As SIPTransaction
        If response.FirstVia Is Nothing Then Throw New ArgumentNullException("response.FirstVia")

        Dim branch = response.FirstVia.Branch
        SyncLock _transactionsLock
            For Each transaction In _transactions

                If transaction.Request Is Nothing Then Continue For
                If transaction.Request.FirstVia Is Nothing Then Continue For

                If transaction.Request.FirstVia.Branch = branch AndAlso response.CSeqHeader.Method = transaction.Request.CSeqHeader.Method AndAlso response.CSeqHeader.Sequence = transaction.Request.CSeqHeader.Sequence Then
                    Return transaction
                End If
            Next
        End SyncLock
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds transaction matching request (for server transactions)
    ''' </summary>
    ''' <remarks>Added Overload to filter by INVITE request only for ACK, CANCEL requests</remarks>
    Public Function Find(request As SIPRequest, matchMethod As SIPRequest.RequestMethod) As SIPTransaction
        ' When the branch is flagged by IsBranchMagic, matching uses only the branch, the Via
        ' endpoint and the stored request's method. For example, an ACK or CANCEL is looked up
        ' with matchMethod Invite so that it finds the INVITE transaction.
        Dim viaHeader = request.FirstVia
        If viaHeader IsNot Nothing AndAlso viaHeader.Branch IsNot Nothing AndAlso viaHeader.IsBranchMagic Then
            Dim branch = request.FirstVia.Branch
            SyncLock _transactionsLock
                For Each transaction In _transactions
                    If transaction.Request Is Nothing Then Continue For
                    Dim transactionVia = transaction.Request.FirstVia
                    If transactionVia Is Nothing Then Continue For

                    If transactionVia.Branch = branch AndAlso transactionVia.EndPoint.Equals(viaHeader.EndPoint) AndAlso transaction.Request.Method = matchMethod Then
                        SIPClient.Log.WriteVerbose("Find transaction successful")
                        Return transaction
                    End If
                Next
            End SyncLock
            ' With a magic branch, a failed match returns here and never falls through to the
            ' field-by-field comparison below.
            Return Nothing
        End If

        SyncLock _transactionsLock
            For Each transaction In _transactions
                If transaction.Request Is Nothing Then Continue For
                ' Without a usable branch, every identifying field must agree: request URI, both
                ' tags, Call-ID, the full CSeq value and the top Via endpoint.
                If request.RequestUri = transaction.Request.RequestUri AndAlso request.ToHeader.Tag = transaction.Request.ToHeader.Tag AndAlso request.FromHeader.Tag = transaction.Request.FromHeader.Tag AndAlso request.CallIdHeader.Value = transaction.Request.CallIdHeader.Value AndAlso request.CSeqHeader.Value = transaction.Request.CSeqHeader.Value AndAlso request.FirstVia.EndPoint.Equals(transaction.Request.FirstVia.EndPoint) Then
                    Return transaction
                End If
            Next
        End SyncLock

        Return Nothing

    End Function

    ''' <summary>
    ''' The transaction starts with no request and is bound to the UDP transport; its caller
    ''' supplies the request when it sends.
    ''' </summary>
    Public Function CreateClientTransaction() As SIPTransaction
        Dim transaction As New SIPTransaction(_UdpTransport)
        SyncLock _transactionsLock
            If SIPClient.Log IsNot Nothing Then
                SIPClient.Log.WriteVerbose("Adding new client transaction to transactions collection")
            End If
            _transactions.Add(transaction)
        End SyncLock
        Return transaction
    End Function

    Public Function CreateServerTransaction(request As SIPRequest) As SIPTransaction
        Dim initialState As SIPTransaction.TransactionState
        ' An INVITE server transaction starts in Proceeding and all other methods start in Trying,
        ' so each enters the state machine at a different point.
        If request.Method = SIPRequest.RequestMethod.Invite Then
            initialState = SIPTransaction.TransactionState.Proceeding
        Else
            initialState = SIPTransaction.TransactionState.Trying
        End If


        Dim transaction As New SIPTransaction(_UdpTransport, request, initialState)
        SyncLock _transactionsLock
            If SIPClient.Log IsNot Nothing Then
                SIPClient.Log.WriteVerbose("Adding new server transaction to transactions collection")
            End If
            _transactions.Add(transaction)
        End SyncLock
        Return transaction
    End Function

    ''' <summary>
    ''' Stopping the timer first keeps expiry from running while transactions are aborted. Aborted
    ''' transactions stay in the list.
    ''' </summary>
    Public Sub Close()
        _Timer.Stop()
        SyncLock _transactionsLock
            For Each transaction In _transactions
                transaction.Abort()
            Next
        End SyncLock
        If (_UdpTransport IsNot Nothing) Then
            _UdpTransport.Close()
        End If
        If (_TcpTransport IsNot Nothing) Then
            _TcpTransport.Close()
        End If
    End Sub

    ''' <summary>
    ''' The first line tells the message type. A status line begins with "SIP/2.0", while a request
    ''' line carries it after the URI.
    ''' </summary>
    Private Sub ProcessUdpDataReceivedViaTransportLayer(sender As Object, e As UADataReceivedEventArgs) Handles _UdpTransport.DataReceived
        'We now have a UDP packet which has come in on the well known SIP port.
        'Take one of two actions:
        '1) Send it to the transaction layer to see whether it matches an
        '   existing transaction.
        '2) Otherwise pass the request on to the main SIP request handler.
        If (e.Data.StartsWith("SIP/2.0")) Then
            ProcessResponse(New SIPResponse(e.Data, e.EndPoint))
        Else
            If e.Data.Contains("SIP/2.0") Then
                ProcessRequest(SIPRequest.GetRequest(e.Data, e.EndPoint), e.EndPoint)
            Else
                ' Data that is not SIP is compared with the two keep-alive forms. Anything else is
                ' logged as hex; for example, a lone CRLF appears as "0D-0A".
                If e.Data = ControlChars.CrLf + ControlChars.CrLf Then
                    'Just a regular NAT keep alive
                    SIPClient.Log.WriteVerbose("SIP Keep alive received (CR LF CR LF)")
                ElseIf e.Data = ControlChars.NullChar.ToString + ControlChars.NullChar.ToString + ControlChars.NullChar.ToString + ControlChars.NullChar.ToString Then
                    SIPClient.Log.WriteVerbose("SIP Keep alive received (00 00 00 00)")
                Else
                    Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(e.Data)

                    SIPClient.Log.WriteWarning("Unexpected data recieved ({0} bytes) - {1} from {2}", e.Data.Length, BitConverter.ToString(data), e.EndPoint.ToString())
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' TCP data gets no keep-alive filtering: anything that does not start with a status line is
    ''' parsed as a request.
    ''' </summary>
    Private Sub ProcessTCPDataReceivedViaTransportLayer(sender As Object, e As UADataReceivedEventArgs) Handles _TcpTransport.DataReceived
        If (e.Data.StartsWith("SIP/2.0")) Then
            ProcessResponse(New SIPResponse(e.Data, e.EndPoint))
        Else
            ProcessRequest(SIPRequest.GetRequest(e.Data, e.EndPoint), e.EndPoint)
        End If
    End Sub


    ''' <summary>
    ''' Unmatched responses are only logged. A matched response may queue a PRACK, raise
    ''' ResponseReceived, send an ACK, queue session processing, and finally always signals the
    ''' transaction.
    ''' </summary>
    Private Sub ProcessResponse(response As SIPResponse)
        If (response Is Nothing) Then
            Throw New ArgumentNullException("response")
        End If

        Dim sipTransaction = Find(response)

        Try
            ' The fallback branch logs each field on its own line, so a field that breaks the
            ' combined format string can still be told apart from the rest.
            SIPClient.Log.WriteLine(String.Format("START - Process Response received from {0}: {1} {2} - {3},{4},{5}", response.ReceivedFrom, response.StatusCode, response.ReasonPhrase, response.CallIdHeader.Value, response.FromHeader.Tag, response.ToHeader.Tag))
        Catch ex As Exception
            SIPClient.Log.WriteError(String.Format("Process Response received from {0}", response.GetMessage()))
            SIPClient.Log.WriteError("{0}", response.ReceivedFrom)
            SIPClient.Log.WriteError("{0}", response.StatusCode)
            SIPClient.Log.WriteError("{0}", response.ReasonPhrase)
            SIPClient.Log.WriteError("{0}", response.CallIdHeader.Value)
            SIPClient.Log.WriteError("{0}", response.FromHeader.Tag)
            SIPClient.Log.WriteError("{0}", response.ToHeader.Tag)
        End Try

        If (sipTransaction Is Nothing) Then
            SIPClient.Log.WriteWarning("Unmatched response received - {0}", response.GetMessage())
        Else
            ' Only 101–199 qualify, so a 100 never draws a PRACK. For example, a 180 carrying a
            ' Require or Supported header queues one PRACK, and Exit For stops a second header
            ' from queueing another.
            If response.StatusCode > 100 AndAlso response.StatusCode < 200 Then 'Don't bother with 100 Trying
                For Each responseHeader In response.Headers

                    'From RFC 3261 - 13.2.1 Creating the Response
                    '100rel: A UAS which requires reliability of provisional responses
                    'MUST include a Require header field (Section 20.32) in all
                    'reliable provisional responces to the INVITE.The Require header
                    'field MUST contain the option tag 100rel(Section 19.2)
                    If responseHeader.Name = "Require" OrElse responseHeader.Name = "Supported" Then
                        ' Sent from the thread pool so the receive handler returns without waiting
                        ' on the PRACK exchange.
                        ThreadPool.QueueUserWorkItem(AddressOf SendPrack, New TransactionResponsePair(sipTransaction, response))
                        Exit For
                    End If
                Next
            End If

            ' AndAlso binds tighter than OrElse, so this reads as: any final response, or a
            ' SessionProgress or Ringing response whose content type is exactly "application/sdp".
            If response.StatusCode >= 200 OrElse (response.StatusCode = SIPResponse.ResponseStatusCodes.SessionProgress OrElse response.StatusCode = SIPResponse.ResponseStatusCodes.Ringing) AndAlso response.ContentType = "application/sdp" Then 'Attempt to reduce chatter
                'Only want to bubble up responses to the higher layer in specific cases

                If response.StatusCode <> SIPResponse.ResponseStatusCodes.RequestTerminated Then
                    ' The event is raised synchronously on the receiving thread, before the
                    ' transaction is signalled below.
                    RaiseEvent ResponseReceived(Me, New ResponseReceivedEventArgs(response, sipTransaction))
                Else
                    'No need to trigger events
                End If

                If sipTransaction.Request.Method = SIPRequest.RequestMethod.Invite Then

                    'As per RFC conditions
                    If response.StatusCode <> SIPResponse.ResponseStatusCodes.RequestPending AndAlso response.StatusCode >= 300 Then
                        ' Failure responses of 300 and above, except RequestPending, are ACKed
                        ' here within the INVITE's handling. Success responses are ACKed later
                        ' through SendSuccessAck once a session is found.
                        SendAck(sipTransaction.Request, response)
                    End If

                    'Process auth responses 
                    Select Case response.StatusCode
                        Case SIPResponse.ResponseStatusCodes.Unauthorized, SIPResponse.ResponseStatusCodes.ProxyAuthenticationRequired
                            'Will be responded to by the session layer
                        Case Else
                            ' Session updates run on the thread pool because
                            ' ProcessSessionOnResponseReceived may wait up to a second for the
                            ' session to appear.
                            ThreadPool.QueueUserWorkItem(AddressOf ProcessSessionOnResponseReceived, New TransactionResponsePair(sipTransaction, response))
                    End Select
                End If
            End If

            'Tell the transaction what response has been recieved
            sipTransaction.SignalResponseReceived(response)
        End If
        SIPClient.Log.WriteVerbose(String.Format("END - Process Response received from {0}: {1} {2} - {3},{4},{5}", response.ReceivedFrom, response.StatusCode, response.ReasonPhrase, response.CallIdHeader.Value, response.FromHeader.Tag, response.ToHeader.Tag))
    End Sub

    ''' <summary>
    ''' The ACK is built from the original request and the response, then sent outside any
    ''' transaction to where the INVITE went.
    ''' </summary>
    Private Sub SendAck(originalRequest As SIPRequest, response As SIPResponse)

        'Need to retain the contact header here
        Dim sipRequest As New SIPAckRequest(originalRequest, response)

        SendRequestWithoutTransaction(originalRequest.SentTo, sipRequest)

    End Sub


    ''' <summary>
    ''' The state object is the TransactionResponsePair queued from ProcessResponse.
    ''' </summary>
    Private Sub SendPrack(state As Object)

        Dim tri As TransactionResponsePair = state
        Dim prackRequest As New SIPPrackRequest(tri.Transaction, tri.Response)

        Dim rseqHeader As SIPHeader = tri.Response.GetHeader("RSEQ")
        Dim cseqHeader As SIPHeader = tri.Response.GetHeader("CSEQ")

        If rseqHeader IsNot Nothing And cseqHeader IsNot Nothing Then

            ' RAck joins the response's RSeq and CSeq values with a space; RSeq "1" and CSeq "314
            ' INVITE" give "1 314 INVITE". If either header is missing, no PRACK is sent.
            Dim rackHeader As New SIPStandardHeader("RAck", String.Format("{0} {1}", rseqHeader.Value, cseqHeader.Value))
            prackRequest.Headers.Add(rackHeader)

            Dim originalInvite = TryCast(tri.Transaction.Request, SIPInviteRequest)
            If originalInvite IsNot Nothing Then

                ' For an INVITE, the PRACK goes through a new client transaction using the
                ' invite's A member. For any other request it is sent once to SentTo, with no
                ' transaction.
                Dim prackResponse = Me.CreateClientTransaction().SendRequest(originalInvite.A, False, prackRequest)
            Else
                SendRequestWithoutTransaction(tri.Transaction.Request.SentTo, prackRequest)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used in the case where the UAS hasn't told us to use PRACK (RFC 3262)
    ''' with a reliable early response.
    ''' </summary>
    Public Sub SendSuccessAck(session As SIPSession, response As SIPResponse, destination As IPEndPoint, via As IPEndPoint)

        ' Builds the ACK from the session's first dialog and that dialog request's Contact, always
        ' over UDP, with the given via endpoint; the session must have at least one dialog.
        Dim sipRequest As New SIPAckRequest(session.Dialogs(0), response, session.Dialogs(0).Request.ContactHeader, SIPTransport.TransportProtocol.UDP, via, True)

        SendRequestWithoutTransaction(destination, sipRequest)

    End Sub

    ''' <summary>
    ''' Once a session has provisionally responded with SessionProgress or Ringing, PRACK it.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SendSuccessPrack(session As SIPSession, response As SIPResponse, destination As IPEndPoint, via As IPEndPoint)


        ' Uses the same RAck rule and missing-header behaviour as SendPrack, but takes its dialog
        ' data from the session.
        Dim sipRequest As New SIPPrackRequest(session, response, SIPTransport.TransportProtocol.UDP, via, True)

        Dim rseqHeader As SIPHeader = response.GetHeader("RSEQ")
        Dim cseqHeader As SIPHeader = response.GetHeader("CSEQ")

        If rseqHeader IsNot Nothing And cseqHeader IsNot Nothing Then

            Dim rackHeader As New SIPStandardHeader("RAck", String.Format("{0} {1}", rseqHeader.Value, cseqHeader.Value))
            sipRequest.Headers.Add(rackHeader)

            ' When OriginalInvite.A is set, the PRACK runs in a client transaction whose result is
            ' only logged. Otherwise it is sent once to destination.
            If session.OriginalInvite.A IsNot Nothing Then
                Dim prackResponse = Me.CreateClientTransaction().SendRequest(session.OriginalInvite.A, False, sipRequest)
                If prackResponse Is Nothing Then
                    SIPClient.Log.WriteWarning("Nothing received back from PRACK")
                Else
                    SIPClient.Log.WriteLine("Response received to PRACK: {0}", prackResponse.StatusCode)
                End If
            Else
                SendRequestWithoutTransaction(destination, sipRequest)
            End If


        End If
    End Sub


    ''' <summary>
    ''' Waits for a session to be created with a matching callid, then updates it with the response.
    ''' </summary>
    Private Sub ProcessSessionOnResponseReceived(state As Object)
        Try

            ' The session can be registered through AddSession after its first response arrives,
            ' so the lookup is retried every 50 ms for up to one second, about twenty attempts.
            Dim tri As TransactionResponsePair = state

            Dim session As SIPSession = Nothing
            Dim terminateTime As DateTime = Now.AddSeconds(1)
            While session Is Nothing AndAlso terminateTime > Now
                session = FindSessionMatchRequest(tri.Transaction.Request)

                If session IsNot Nothing Then Exit While
                Threading.Thread.Sleep(50)
            End While

            If session IsNot Nothing Then

                If tri.Response.StatusCode >= 300 Then
                    Dim reason As String
                    ' RequestTerminated gives an empty reason, and every other failure passes its
                    ' reason phrase to OnSessionCancelled.
                    If tri.Response.StatusCode <> SIPResponse.ResponseStatusCodes.RequestTerminated Then reason = tri.Response.ReasonPhrase Else reason = ""
                    If TypeOf (tri.Transaction.Request) Is SIPReinviteRequest Then
                        'Don't cancel the session for failed re-invites
                        Return
                    End If
                    session.OnSessionCancelled(reason)

                    SyncLock _sessionsLock
                        ' Removal here and in SessionEnded can both run; List.Remove on a missing
                        ' item just returns False.
                        _sessions.Remove(session)
                    End SyncLock
                    Return
                End If

                If String.Equals(tri.Response.ContentType, "application/sdp", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(tri.Response.Body) Then
                    ' Only a non-empty SDP body replaces the remote description; anything else
                    ' leaves it unchanged and logs a warning.
                    session.RemoteSDPBody = tri.Response.Body
                Else
                    SIPClient.Log.WriteWarning("Unknown content type - " & tri.Response.ContentType)
                End If

                'RFC 3261
                'New tag required for forking responses.
                session.Dialogs(0).RemoteRecipient.Tag = tri.Response.ToHeader.Tag

                If (tri.Response.StatusCode = SIPResponse.ResponseStatusCodes.SessionProgress OrElse tri.Response.StatusCode = SIPResponse.ResponseStatusCodes.Ringing) AndAlso tri.Response.ContentType = "application/sdp" Then
                    ' Only SessionProgress or Ringing responses with SDP, or final responses,
                    ' reach this task. So the provisional ones make the dialog early and every 2xx
                    ' makes it established.
                    session.Dialogs(0).State = SIPDialog.DialogState.early
                Else
                    session.Dialogs(0).State = SIPDialog.DialogState.established
                End If

                ' Process the contact records supplied by the server.
                If (tri.Response.ContactHeader IsNot Nothing) AndAlso Not tri.Response.ContactHeader.ToString.Contains("tls") Then
                    ' The remote Contact becomes the dialog target unless its text contains the
                    ' lowercase string "tls".
                    session.Dialogs(0).TargetUri = tri.Response.ContactHeader.Uri
                End If

                ' Process any route set records.
                If (TypeOf tri.Transaction.Request Is SIPInviteRequest) Then
                    Dim rr As List(Of SIPHeader) = tri.Response.RecordRouteHeaders
                    ' The route set is stored in reverse of the Record-Route order, the order a
                    ' UAC uses when building its route set.
                    rr.Reverse()
                    session.Dialogs(0).Routes = rr
                End If

                ' Only established dialogs get an ACK. Its via endpoint comes from the
                ' transaction's last response's top Via, or else from the original request's top
                ' Via.
                If session.Dialogs(0).State <> SIPDialog.DialogState.early Then
                    Dim viaHeader As SIPViaHeader = Nothing
                    If tri.Transaction.LastResponse IsNot Nothing AndAlso tri.Transaction.LastResponse.FirstVia IsNot Nothing Then
                        viaHeader = tri.Transaction.LastResponse.FirstVia
                    End If
                    If viaHeader Is Nothing AndAlso tri.Transaction.Request.FirstVia IsNot Nothing Then
                        viaHeader = tri.Transaction.Request.FirstVia
                    End If
                    SendSuccessAck(session, tri.Response, tri.Transaction.Destination, viaHeader.EndPoint)
                End If
                ' Early and established dialogs both report establishment, with the response body
                ' passed up.
                session.OnSessionEstablished(tri.Response.Body)
                Return

            End If

            If tri.Response.StatusCode >= 300 Then
                SIPClient.Log.WriteLine("SIPTransactionLayer.ProcessResponse - no session matched for response {0}", tri.Response.StatusCode)
            Else
                SIPClient.Log.WriteWarning("SIPTransactionLayer.ProcessResponse - no session matched for response - {0}", tri.Response.GetMessage)
            End If

        Catch ex As Exception
            ' Any failure in this background task is logged and not rethrown, so the thread-pool
            ' thread is not taken down.
            SIPClient.Log.WriteError("WaitForSessionToBeCreated - {0}", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Finds the session whose original invite is the request, or which shares its call id and one of its tags.
    ''' </summary>
    Public Function FindSessionMatchRequest(request As SIPRequest) As SIPSession
        ' A session is returned at once if its OriginalInvite is this very request object.
        ' Otherwise the Call-ID must match and at least one of four tag pairings must agree. For
        ' example, a request with the same Call-ID whose From tag equals the dialog's local tag
        ' matches.
        SyncLock _sessionsLock
            For Each session As SIPSession In _sessions
                If session.OriginalInvite IsNot request AndAlso session.OriginalInvite.CallIdHeader.Value <> request.CallIdHeader.Value Then
                    'Two requests couldn't have the same callid
                    Continue For
                End If
                If session.OriginalInvite IsNot request AndAlso session.Dialogs(0).RemoteRecipient.Tag <> request.ToHeader.Tag AndAlso session.Dialogs(0).LocalRecipient.Tag <> request.FromHeader.Tag AndAlso session.Dialogs(0).RemoteRecipient.Tag <> request.FromHeader.Tag AndAlso session.Dialogs(0).LocalRecipient.Tag <> request.ToHeader.Tag Then
                    Continue For

                End If

                Return session
            Next

            Return Nothing
        End SyncLock
    End Function
    ''' <summary>
    ''' Checks only each session's first dialog. The first test accepts a request sent by the remote
    ''' side: same Call-ID, our local tag in To, the remote tag in From. The second accepts the
    ''' reverse tag order and skips the Call-ID check.
    ''' </summary>
    Public Function FindSession(request As SIPRequest) As SIPSession
        SyncLock _sessionsLock
            For Each session As SIPSession In _sessions
                Dim dialog = session.Dialogs(0)
                If dialog.CallId = request.CallIdHeader.Value AndAlso dialog.LocalRecipient.Tag = request.ToHeader.Tag AndAlso dialog.RemoteRecipient.Tag = request.FromHeader.Tag Then
                    Return session
                End If

                If dialog.RemoteRecipient.Tag = request.ToHeader.Tag AndAlso dialog.LocalRecipient.Tag = request.FromHeader.Tag Then
                    Return session
                End If
            Next
        End SyncLock

        Return Nothing
    End Function

    ''' <summary>
    ''' Searches every dialog of every session, but only in the direction of a request sent from the
    ''' remote side: Call-ID, To tag as local and From tag as remote.
    ''' </summary>
    Public Function FindDialog(request As SIPRequest) As SIPDialog
        SyncLock _sessionsLock
            For Each session As SIPSession In _sessions
                For Each dialog As SIPDialog In session.Dialogs

                    If dialog.CallId = request.CallIdHeader.Value AndAlso dialog.LocalRecipient.Tag = request.ToHeader.Tag AndAlso dialog.RemoteRecipient.Tag = request.FromHeader.Tag Then
                        Return dialog
                    End If
                Next
            Next
        End SyncLock

        Return Nothing
    End Function

    ''' <summary>
    ''' No transaction lookup happens here; subscribers to RequestReceived receive the request and
    ''' its source endpoint on the transport's thread.
    ''' </summary>
    Private Sub ProcessRequest(request As SIPRequest, endPoint As IPEndPoint)
        If request.CallIdHeader IsNot Nothing Then
            SIPClient.Log.WriteLine(String.Format("Request received: {0} - {1} {2}", request.Method, request.RequestUri, request.CallIdHeader.Value))
        Else
            SIPClient.Log.WriteLine(String.Format("Request received: {0} - {1}", request.Method, request.RequestUri))
        End If
        RaiseEvent RequestReceived(Me, New RequestReceivedEventArgs(request, endPoint))
    End Sub

    ''' <summary>
    ''' Exceptions are caught and logged so one bad entry does not end this tick's work with an
    ''' unhandled error.
    ''' </summary>
    Private Sub _Timer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        Try

            'If keep alives have been configured, send one every so often
            If _UdpKeepAliveEp IsNot Nothing Then
                ' The counter grows by the timer interval in seconds and is compared with
                ' _UdpKeepAliveSeconds (30), so a keep-alive goes out about every 30 s.
                If _UDPNATKeepAliveCounter > _UdpKeepAliveSeconds Then
                    ' With the 3000 ms interval each tick adds 3. The first keep-alive goes on the
                    ' twelfth tick, when the counter reads 33, and then every eleventh tick after
                    ' that.
                    _UDPNATKeepAliveCounter = 0
                    SendUDPNAT()
                End If
                _UDPNATKeepAliveCounter += _Timer.Interval / 1000
            End If

            ' The snapshot lets RemoveTransaction change the list during the loop, since a List
            ' cannot be modified while it is being enumerated.
            Dim transactions = _transactions.ToArray ' Work around to lock and hold the transaction state for a minimal time.
            For Each transaction In transactions

                Select Case transaction.State
                    ' Finished transactions are dropped once their state has been unchanged for
                    ' one minute. Transactions still in progress are kept for up to an hour.
                    Case SIPTransaction.TransactionState.Completed, SIPTransaction.TransactionState.Terminated, SIPTransaction.TransactionState.Timedout
                        If transaction.StateChangedTime < Now.AddMinutes(-1) Then RemoveTransaction(transaction)
                    Case Else
                        If transaction.StateChangedTime < Now.AddHours(-1) Then RemoveTransaction(transaction)
                End Select
            Next
        Catch excp As Exception
            SIPClient.Log.WriteError(excp.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Threshold compared with the keep-alive counter; a tick sends only once the counter is
    ''' strictly greater than this value.
    ''' </summary>
    Public _UdpKeepAliveSeconds As Integer = 30
    Private _UDPNATKeepAliveCounter As Integer

    Private Sub SendUDPNAT()
        SIPClient.Log.WriteVerbose("Sending UDP NAT keep alive to {0}", _UdpKeepAliveEp)
        ' Sends the same CRLF CRLF form that the UDP handler recognises as an incoming keep-alive.
        _UdpTransport.SendPacket(System.Text.Encoding.UTF8.GetBytes(ControlChars.CrLf + ControlChars.CrLf), _UdpKeepAliveEp)
    End Sub

    ''' <summary>
    ''' The request is serialised as UTF-8 and sent once over UDP, with no retransmission and no
    ''' transaction tracking. The Verbose log level records the whole message, and lower levels
    ''' record only a summary.
    ''' </summary>
    Public Sub SendRequestWithoutTransaction(destination As IPEndPoint, request As SIPRequest)
        Dim reqString As String = request.GetMessage

        Dim reqBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(reqString)
        If SIPClient.Log.Level >= SwitchLevel.Verbose Then
            SIPClient.Log.WriteVerbose(String.Format("Sending out of transaction request to {0}: {2}", destination.ToString, Now, reqString))
        Else
            SIPClient.Log.WriteLine(String.Format("Sending out of transaction request to {0}: {2} {3} - {4},{5},{6}", destination.ToString, Now, request.Method, request.RequestUri, request.CallIdHeader.Value, request.FromHeader.Tag, request.ToHeader.Tag))
        End If
        _UdpTransport.SendPacket(reqBytes, destination)
    End Sub

    ''' <summary>
    ''' Both the cancelled and the ended event are routed to SessionEnded, so a finished session
    ''' takes itself out of the list.
    ''' </summary>
    Public Sub AddSession(session As SIPSession)
        SyncLock _sessionsLock
            _sessions.Add(session)
            AddHandler session.SessionCancelled, AddressOf SessionEnded
            AddHandler session.SessionEnded, AddressOf SessionEnded
        End SyncLock
    End Sub

    Private Sub SessionEnded(sender As Object, e As System.EventArgs)
        ' The sender must be a SIPSession; DirectCast throws for any other type.
        Dim session As SIPSession = DirectCast(sender, SIPSession)
        SyncLock _sessionsLock
            _sessions.Remove(session)
            RemoveHandler session.SessionCancelled, AddressOf SessionEnded
            RemoveHandler session.SessionEnded, AddressOf SessionEnded
        End SyncLock
    End Sub


    Public Property RPort As Boolean = True

#Region "Private Methods"
    ''' <summary>
    ''' The Contains check makes a repeat call do nothing and log nothing. Errors are logged rather
    ''' than thrown, so the timer loop keeps running.
    ''' </summary>
    Friend Sub RemoveTransaction(t As SIPTransaction)
        Try
            SyncLock _transactionsLock
                If _transactions.Contains(t) Then
                    SIPClient.Log.WriteLine("SIPTransactionLayer - {0} - removing from transactions collection (state = {1}, lastStateChangeTime = {2})", t.ToString, t.State.ToString, t.StateChangedTime)
                    _transactions.Remove(t)
                End If
            End SyncLock
        Catch excp As Exception
            SIPClient.Log.WriteError(excp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Carries the transaction and its response through the single Object state argument that
    ''' QueueUserWorkItem allows.
    ''' </summary>
    Private Class TransactionResponsePair
        Public Transaction As SIPTransaction
        Public Response As SIPResponse
        Public Sub New(transaction As SIPTransaction, response As SIPResponse)
            Me.Transaction = transaction
            Me.Response = response
        End Sub
    End Class
#End Region

End Class
