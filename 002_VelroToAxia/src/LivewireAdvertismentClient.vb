' Receives and sends terminal advertisements over UDP and keeps a live table of remote terminals
' and their sources. Two sockets, bound to ports 4001 and 4000, share one receive callback. It
' unwraps each datagram into an RUDPPacket and then a CMsgPacket, and dispatches on the message
' key and its ADVT or ADVD value. Full advertisements create or update terminals and sources,
' status messages update allocation, and unknown short advertisements trigger a unicast request
' for a full one. Every add and remove in the table happens under _TerminalsLock, and any detected
' change logs a sorted source summary and raises SourceAllocationChanged.
Imports System.Net
Imports System.Net.Sockets
Imports System.Timers
Imports VelroTo.Common
Imports System.Text
Imports System.ComponentModel

<LicenseProvider(GetType(BBLicenseProvider))>
Public Class LivewireAdvertismentClient
    Implements IDisposable

    ''' <summary>
    ''' Shared by every instance, so the messages of all clients go to the same log switch.
    ''' </summary>
    Friend Shared Log As New SwitchLog("Livewire", "Livewire", TraceLevel.Info, Common.Log.Instance)

    ''' <summary>
    ''' Destination for outgoing full and short advertisements on port 4001; the constructor joins
    ''' whichever group it is given, which need not be this one.
    ''' </summary>
    Public Shared ReadOnly MulticastAddress As IPAddress = IPAddress.Parse("239.192.255.3")

    ''' <summary>
    ''' Bound to port 4001 and joined to the multicast group, so it receives the advertisements that
    ''' terminals broadcast.
    ''' </summary>
    Private _UdpClientControl As UdpClient
    ''' <summary>
    ''' Bound to port 4000; all sends go out through this socket, so unicast replies to them arrive
    ''' here.
    ''' </summary>
    Private _UdpClientAudio As UdpClient
    Public Event SourceAllocationChanged As EventHandler
    Public Event FullAdvertismentRequestReceived As EventHandler
    ''' <summary>
    ''' Keyed by HWID, the 16-bit hardware id carried in each TERM block; the receive thread and the
    ''' timer thread both add and remove entries under _TerminalsLock.
    ''' </summary>
    Private _Terminals As New Dictionary(Of UInt16, LivewireTerminal)
    Private _TerminalsLock As New Object
    ''' <summary>
    ''' Sequence number stamped on each outgoing RUDP packet; it is advanced before every send.
    ''' </summary>
    Private _RudpSeq As UInt32
    ''' <summary>
    ''' Fires every 15 seconds on a thread-pool thread to drop terminals whose Lapsed flag is set.
    ''' </summary>
    Private WithEvents _Timer_CheckTerminals As New Timers.Timer(15000)

    <Obsolete("Only for use by license provider")>
    Public Sub New()
        ' Only validates the license; no sockets are opened, so Close and Dispose find both
        ' clients Nothing and do nothing.
        LicenseManager.Validate(GetType(LivewireAdvertismentClient))
    End Sub

    Public Sub New(ByVal multicastGroup As IPAddress)
        LicenseManager.Validate(GetType(LivewireAdvertismentClient))

        ' Binding fixed ports means a second instance in the same process, or another program on
        ' these ports, makes this constructor throw.
        _UdpClientControl = New UdpClient(4001)
        _UdpClientAudio = New UdpClient(4000)

        ' Only the control socket joins the group; the audio socket sees only unicast traffic sent
        ' to port 4000.
        _UdpClientControl.JoinMulticastGroup(multicastGroup)

        ' Each socket passes itself as the async state, so the single callback knows which client
        ' to end and re-arm.
        _UdpClientControl.BeginReceive(AddressOf _ReceiveProc, _UdpClientControl)
        _UdpClientAudio.BeginReceive(AddressOf _ReceiveProc, _UdpClientAudio)

        _Timer_CheckTerminals.Start()

        Dim random As New Random
        ' Random start in 1 to Int32.MaxValue - 1, so a restarted client is unlikely to reuse the
        ' previous run's sequence numbers.
        _RudpSeq = CUInt(random.Next(1, Integer.MaxValue))
    End Sub

    ''' <summary>
    ''' Runs once per datagram on an I/O thread and must re-arm its own socket, otherwise that
    ''' socket stops receiving for good.
    ''' </summary>
    Private Sub _ReceiveProc(ByVal ar As IAsyncResult)
        Try
            Dim udpClient = CType(ar.AsyncState, UdpClient)

            ' A socket whose underlying Client is already gone has been closed, so the loop ends
            ' here without re-arming.
            If udpClient.Client Is Nothing Then Exit Sub

            Dim remoteEp As IPEndPoint = Nothing

            ' remoteEp is filled in by EndReceive with the sender's address, which is used only
            ' for logging.
            Dim data As Byte() = udpClient.EndReceive(ar, remoteEp)

            Try
                Dim rudpPacket As New RUDPPacket(data)

                Try
                    ' Parse errors at this level log the RUDP payload in hex, while errors in the
                    ' RUDP wrapper itself log the whole datagram.
                    Dim msg = CMsgPacket.GetCMsg(rudpPacket.Data)

                    Log.WriteVerbose("Received from {0}: {1} - {2}", remoteEp, rudpPacket.ToString, msg.ToString)

                    Select Case msg.Key
                        Case "NEST"
                            Dim advt As Object = Nothing

                            If msg.Values.TryGetValue("ADVT", advt) Then
                                ' ADVT 3 and 4 both carry per-source status and share one handler.
                                Select Case CType(advt, UInt16)
                                    Case 1 'full advertisment
                                        _ProcessFullAdvertisment(msg)
                                    Case 2 'short advertisment
                                        _ProcessShortAdvertisment(msg)
                                    Case 3
                                        _ProcessLongStatus(msg)
                                    Case 4
                                        _ProcessLongStatus(msg)
                                    Case Else
                                        Log.WriteWarning("Unsupported ADVT - {0}", msg.ToString)

                                End Select
                            Else
                                Log.WriteWarning("No ADVT in packet")
                            End If

                        Case "READ"
                            Dim advd As Object = Nothing

                            If msg.Values.TryGetValue("ADVD", advd) Then
                                ' Only ADVD 1 is acted on; other ADVD values, and READ messages
                                ' without ADVD, are ignored without logging.
                                Select Case CType(advd, UInt16)
                                    Case 1 'request for full advertisement
                                        Log.WriteVerbose("Full advertisement request received from {0}", remoteEp)

                                        ' Raised on the receive thread, so handlers run before
                                        ' this socket is re-armed and should return quickly.
                                        RaiseEvent FullAdvertismentRequestReceived(Me, EventArgs.Empty)
                                End Select
                            End If

                        Case Else
                            Log.WriteWarning("Unknown message ID - {0}", msg.ToString)
                    End Select
                Catch ex As Exception
                    Log.WriteError(ex.ToString)
                    Log.WriteError(BitConverter.ToString(rudpPacket.Data))
                End Try
            Catch ex As Exception
                Log.WriteError(ex.ToString)
                Log.WriteError(BitConverter.ToString(data))
            Finally
                ' Re-arms after any parse or dispatch failure, so one malformed packet never stops
                ' the receive loop.
                udpClient.BeginReceive(AddressOf _ReceiveProc, udpClient)
            End Try
        Catch ex As ObjectDisposedException
            'ObjectDisposedException - when the udpClient is closed during BeginReceive
        Catch ex As SocketException
            ' A failed receive, such as a reset after a unicast request to an unreachable
            ' terminal, leaves the socket open, so receiving goes on.
            Log.WriteError(ex.ToString)
            Try
                ' The async state still holds the socket even when the exception came from
                ' EndReceive; a socket closed meanwhile is left silent.
                CType(ar.AsyncState, UdpClient).BeginReceive(AddressOf _ReceiveProc, ar.AsyncState)
            Catch exClosed As ObjectDisposedException
            End Try
        Catch ex As Exception
            ' Any other failure is logged and the socket is not re-armed.
            Log.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Source entries of one advertisement may arrive over several packets. They are buffered in
    ''' terminal.MessagePackets until their count equals NUMS, then reconciled into terminal.Sources
    ''' as a whole. Reading a missing TERM field throws, and the receive callback logs it.
    ''' </summary>
    Private Sub _ProcessFullAdvertisment(ByVal cMsg As CMsgPacket)
        Dim configChanged As Boolean

        Dim cMsgTerm = cMsg.Data.Item("TERM")
        Dim advertisementVersion = CType(cMsgTerm.Values.Item("ADVV"), UInt32)
        Dim primaryHardwareId = CType(cMsgTerm.Values.Item("HWID"), UInt16)
        Dim sourceCount = CType(cMsgTerm.Values.Item("NUMS"), UInt16)
        ' INIP and UDPC give the terminal's unicast endpoint, stored on the terminal for later
        ' requests.
        Dim inip = _IPAddressFromUInt32(CType(cMsgTerm.Values.Item("INIP"), UInt32))
        Dim udpc = CType(cMsgTerm.Values.Item("UDPC"), UInt16)

        Dim terminalNameChanged As Boolean
        Dim terminalName = _GetStringFromTerminatedByteArray(CType(cMsgTerm.Values.Item("ATRN"), Byte()))
        Dim terminal As LivewireTerminal = Nothing

        SyncLock _TerminalsLock
            ' A known terminal is refreshed every time, but its fields are rewritten only when
            ' HasChanged reports a change for this ADVV.
            If _Terminals.TryGetValue(primaryHardwareId, terminal) Then
                terminal.UpdateLastContact()
                If terminal.HasChanged(advertisementVersion) Then
                    terminal.Update(advertisementVersion, inip, udpc, terminalName, sourceCount)

                    terminalNameChanged = True
                    configChanged = True
                End If
            Else
                ' A new terminal is recorded before any of its sources are complete, so it appears
                ' in the table with an empty Sources map until its buffer fills.
                terminal = New LivewireTerminal(primaryHardwareId, advertisementVersion, inip, udpc, terminalName, sourceCount)
                _Terminals.Add(primaryHardwareId, terminal)

                terminalNameChanged = True
                configChanged = True
            End If

            If terminalNameChanged Then Log.WriteVerbose("Terminal new/changed - {0} ({1} sources)", terminal.ToString, sourceCount)

            For Each kvp In cMsg.Data
                ' Only keys of the form S followed by digits, such as S001, are source entries;
                ' TERM and any other key are skipped here.
                If kvp.Key.StartsWith("S") Then
                    If IsNumeric(kvp.Key.Substring(1)) Then
                        ' A partial buffer older than 10 seconds belongs to an earlier, incomplete
                        ' round. It is dropped so stale and fresh entries never combine into a
                        ' false complete set.
                        If terminal.MessagePackets.Count > 0 AndAlso Now - terminal.MessageTime > TimeSpan.FromSeconds(10) Then
                            Log.WriteWarning("Discarding old source advertisments - (received: {0:HH:mm:ss.fff}", terminal.MessageTime)
                            terminal.MessagePackets.Clear()
                        End If

                        terminal.MessageTime = Now

                        ' A key repeated by the next advertisement replaces the one buffered.
                        terminal.MessagePackets(kvp.Key) = kvp.Value
                    End If
                Else
                    'Unknown key - should be "TERM" handled already
                End If
            Next

            ' Example: NUMS is 3 and the packets carry S001, S002, then S003. Only after S003 does
            ' the count reach 3, and then reconciling runs; a terminal with NUMS 0 reconciles on
            ' every full advertisement.
            If terminal.SourceCount = terminal.MessagePackets.Count Then

                Try
                    For Each kvp In terminal.MessagePackets
                        Dim oSource = kvp.Value

                        Dim sourceNameBytes = CType(oSource.Values.Item("PSNM"), Byte())
                        Dim firstSourceName = _GetStringFromTerminatedByteArray(sourceNameBytes)

                        Dim PSID = CType(oSource.Values.Item("PSID"), UInt32)
                        ' Only PSNM, PSID, FAST, FSID and BSID are read from each source; other
                        ' fields sent in the entry are ignored.
                        Dim FAST = CType(oSource.Values.Item("FAST"), Byte)
                        Dim FSID = _IPAddressFromUInt32(CType(oSource.Values.Item("FSID"), UInt32))
                        Dim BSID = _IPAddressFromUInt32(CType(oSource.Values.Item("BSID"), UInt32))

                        Dim sourceChanged As Boolean = False
                        Dim oLivewireSource As LivewireSource = Nothing

                        ' Sources are keyed by their entry name such as S002, not by PSID, so a
                        ' renumbered entry counts as a different source.
                        If terminal.Sources.TryGetValue(kvp.Key, oLivewireSource) Then
                            If oLivewireSource.HasChanged(advertisementVersion) Then
                                oLivewireSource.Update(advertisementVersion, firstSourceName, PSID, FAST, FSID, BSID)

                                Log.WriteVerbose("Source changed: {0}", oLivewireSource.ToString)

                                sourceChanged = True
                            End If
                        Else
                            oLivewireSource = New LivewireSource(terminal, advertisementVersion, firstSourceName, PSID, FAST, FSID, BSID)
                            terminal.Sources.Add(kvp.Key, oLivewireSource)

                            Log.WriteVerbose("Source added: {0}", oLivewireSource.ToString)

                            sourceChanged = True
                        End If

                        If sourceChanged Then
                            configChanged = True
                        End If
                    Next

                    ' Keys are copied to an array first because removing from a dictionary while
                    ' enumerating it throws.
                    Dim sources(terminal.Sources.Count - 1) As String

                    terminal.Sources.Keys.CopyTo(sources, 0)

                    For Each sourceKey In sources
                        ' Any source absent from the completed set is removed; removal alone does
                        ' not set configChanged.
                        If Not terminal.MessagePackets.ContainsKey(sourceKey) Then
                            Log.WriteVerbose("Removing source {0}@{1}", sourceKey, terminal.TerminalName)

                            terminal.Sources.Remove(sourceKey)
                        End If
                    Next

                Finally
                    ' The buffer is cleared even when a field is missing or a cast fails, so the
                    ' next advertisement starts a fresh set.
                    terminal.MessagePackets.Clear()
                End Try
            End If
        End SyncLock

        ' Called after the lock is released; _ChangeDetected takes the lock itself to build its
        ' snapshot.
        If configChanged Then _ChangeDetected()
    End Sub

    ''' <summary>
    ''' A short advertisement only proves the terminal is alive; it carries no source data.
    ''' </summary>
    Private Sub _ProcessShortAdvertisment(ByVal cMsg As CMsgPacket)
        Dim cMsgTerm = cMsg.Data.Item("TERM")
        Dim primaryHardwareId = CType(cMsgTerm.Values.Item("HWID"), UInt16)
        Dim terminal As LivewireTerminal = Nothing

        ' Read without _TerminalsLock, so this races with adds and removes on the other threads.
        If _Terminals.TryGetValue(primaryHardwareId, terminal) Then
            terminal.UpdateLastContact()

            Log.WriteVerbose("{0} - short advertisment", terminal.ToString)
        Else
            Dim iNIP = _IPAddressFromUInt32(CType(cMsgTerm.Values.Item("INIP"), UInt32))
            Dim uDPC = CType(cMsgTerm.Values.Item("UDPC"), UInt16)

            Log.WriteVerbose("Unknown short advertisement received - requesting full advertisment for {0}:{1}", iNIP, uDPC)

            ' Asks an unknown terminal directly for a full advertisement, which then arrives
            ' through _ProcessFullAdvertisment.
            _SendFullAdvertisementRequest(New IPEndPoint(iNIP, uDPC))
        End If
    End Sub

    Private Sub _SendFullAdvertisementRequest(ByVal ep As IPEndPoint)

        Dim msgOutbound As New CMsgPacket("READ")

        ' ADVD 1 is the same value that the receive path treats as a full-advertisement request.
        msgOutbound.Values.Add("ADVD", CType(1, Byte))
        msgOutbound.Values.Add("PVER", CType(3, UInt16))

        _SendMessageOutgoing(msgOutbound, ep)

    End Sub

    ''' <summary>
    ''' Handles ADVT 3 and 4. It updates PSID and BUSY only for sources already known from a full
    ''' advertisement, and ignores unknown terminals and sources.
    ''' </summary>
    Private Sub _ProcessLongStatus(ByVal cMsg As CMsgPacket)
        Dim configChanged As Boolean

        Dim cMsgTerm = cMsg.Data.Item("TERM")
        Dim primaryHardwareId = CType(cMsgTerm.Values.Item("HWID"), UInt16)
        Dim terminal As LivewireTerminal = Nothing

        SyncLock _TerminalsLock
            If _Terminals.TryGetValue(primaryHardwareId, terminal) Then

                For Each kvp In cMsg.Data
                    If kvp.Key.StartsWith("S") Then
                        If IsNumeric(kvp.Key.Substring(1)) Then
                            Dim cMsgSource = kvp.Value

                            Dim oSource As LivewireSource = Nothing
                            If terminal.Sources.TryGetValue(kvp.Key, oSource) Then
                                Dim busy = CType(cMsgSource.Values.Item("BUSY"), UInt64)
                                Dim psId = CType(cMsgSource.Values.Item("PSID"), UInt32)

                                ' Both fields are compared before writing, so an unchanged status
                                ' message triggers no summary or event.
                                If oSource.PrimarySourceId <> psId Then
                                    oSource.PrimarySourceId = psId
                                    configChanged = True
                                End If

                                If oSource.Busy <> busy Then
                                    oSource.Busy = busy
                                    configChanged = True
                                End If
                            End If
                        End If
                    Else
                        'Unknown key - should be "TERM" handled already
                    End If
                Next

            End If
        End SyncLock

        If configChanged Then _ChangeDetected()
    End Sub

    ''' <summary>
    ''' The wire value holds the address most significant byte first. Example on a little-endian
    ''' host: 0x0A000001 gives bytes 01 00 00 0A, reversed to 10.0.0.1.
    ''' </summary>
    Private Function _IPAddressFromUInt32(ByVal value As UInt32) As IPAddress

        Dim bytes() As Byte = BitConverter.GetBytes(value)
        Array.Reverse(bytes)

        Return New IPAddress(bytes)

    End Function

    Private Function _UInt32FromIPAddress(ByVal value As IPAddress) As UInt32

        Dim bytes() As Byte = value.GetAddressBytes
        Array.Reverse(bytes)

        Return BitConverter.ToUInt32(bytes, 0)

    End Function

    ''' <summary>
    ''' Decodes with the system default code page and cuts at the first NUL. A field with no NUL is
    ''' returned in full, and an empty array gives an empty string.
    ''' </summary>
    Private Function _GetStringFromTerminatedByteArray(ByVal bytes() As Byte) As String
        Dim decoded = Encoding.Default.GetString(bytes)
        Dim terminator = decoded.IndexOf(ChrW(0))

        If terminator >= 0 Then
            Return decoded.Substring(0, terminator)
        Else
            Return decoded
        End If
    End Function

    ''' <summary>
    ''' Produces exactly length bytes. Example: "Mic 1" with length 16 gives 5 text bytes and 11
    ''' zero bytes, while a name of 16 or more characters fills the field with no terminating zero.
    ''' </summary>
    Private Function _GetTerminatedByteArrayFromString(ByVal value As String, ByVal length As Integer) As Byte()
        If value.Length > length Then
            value = value.Substring(0, length)
        End If

        Dim bytes = Encoding.Default.GetBytes(value)

        ' ReDim Preserve pads with zeros or cuts off bytes beyond length, which also bounds
        ' multi-byte encodings.
        ReDim Preserve bytes(length - 1)

        Return bytes
    End Function

    ''' <summary>
    ''' Closing the sockets ends the receive loop: pending callbacks fail with
    ''' ObjectDisposedException or find Client Nothing, and do not re-arm.
    ''' </summary>
    Public Sub Close()
        If _UdpClientControl IsNot Nothing Then
            _UdpClientControl.Close()
            _UdpClientControl = Nothing
        End If
        If _UdpClientAudio IsNot Nothing Then
            _UdpClientAudio.Close()
            _UdpClientAudio = Nothing
        End If
    End Sub

    Private _Disposed As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the disposing path closes sockets; the finalizer path has nothing unmanaged of its
        ' own to release.
        If Not _Disposed Then
            If disposing Then
                Me.Close()
            End If
        End If
        _Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Timer handler that prunes lapsed terminals without raising SourceAllocationChanged.
    ''' </summary>
    Private Sub _Timer_CheckTerminals_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer_CheckTerminals.Elapsed

        Try
            Dim sb As New StringBuilder
            Dim aTerminals() As LivewireTerminal

            SyncLock _TerminalsLock
                ' Copying the values first lets terminals be removed inside the loop; with no
                ' terminals the array has length zero.
                ReDim aTerminals(_Terminals.Count - 1)
                _Terminals.Values.CopyTo(aTerminals, 0)

                For Each oTerminal In aTerminals
                    If oTerminal.Lapsed Then
                        Log.WriteLine("{0} - Lapsed - removing from list", oTerminal.ToString)
                        _Terminals.Remove(oTerminal.HardwareId)
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            Log.WriteError("_Timer_CheckTerminals_Elapsed - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a snapshot of all sources under the lock, then logs it and raises
    ''' SourceAllocationChanged outside the lock. Lapsed terminals found here are removed as well.
    ''' </summary>
    Private Sub _ChangeDetected()

        Try
            Dim sb As New StringBuilder
            Dim aTerminals() As LivewireTerminal

            Dim sources As New SortedList(Of String, LivewireSource)

            SyncLock _TerminalsLock
                ReDim aTerminals(_Terminals.Count - 1)
                _Terminals.Values.CopyTo(aTerminals, 0)

                For Each oTerminal In aTerminals
                    If oTerminal.Lapsed Then
                        Log.WriteLine("{0} - Lapsed - removing from list", oTerminal.ToString)
                        _Terminals.Remove(oTerminal.HardwareId)
                    Else
                        For Each oSource In oTerminal.Sources.Values
                            ' The PSID is padded to eight digits, so ids up to 8 digits sort
                            ' numerically. A duplicate id gets an x appended, for example 00000042
                            ' and then 00000042x, so no source is dropped from the summary.
                            Dim key As String = String.Format("{0:00000000}", oSource.PrimarySourceId)
                            Do While sources.ContainsKey(key)
                                key = key & "x"
                            Loop

                            sources.Add(key, oSource)
                        Next
                    End If
                Next
            End SyncLock

            For Each oSource In sources.Values
                sb.AppendLine()

                ' BusyFaderAddress is the allocation as seen by the source; when there is none the
                ' summary shows a dash.
                Dim fader = oSource.BusyFaderAddress

                If fader Is Nothing Then
                    sb.AppendFormat("{0} - {1}@{2} - Allocated: -", oSource.PrimarySourceId, oSource.SourceName, oSource.Terminal.TerminalName)
                Else
                    Dim terminalName = ResolveTerminalName(fader.Address)

                    If terminalName IsNot Nothing Then
                        ' The fader port is shown one-based: port 0 appears as 1.
                        sb.AppendFormat("{0} - {1}@{2} - Allocated: {3}@{4}", oSource.PrimarySourceId, oSource.SourceName, oSource.Terminal.TerminalName, fader.Port + 1, terminalName)
                    Else
                        sb.AppendFormat("{0} - {1}@{2} - Allocated: {3}@{4}", oSource.PrimarySourceId, oSource.SourceName, oSource.Terminal.TerminalName, fader.Port + 1, fader.Address)
                    End If
                End If
            Next

            Log.WriteVerbose("Source summary (Total terminals: {0}, Total sources: {1});{2}", aTerminals.Length, sources.Count, sb.ToString)

            ' Raised on whichever thread saw the change, either the receive thread or a timer
            ' path.
            RaiseEvent SourceAllocationChanged(Me, EventArgs.Empty)

        Catch ex As Exception
            Log.WriteError("_Timer_CheckTerminals_Elapsed - {0}", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the live dictionary itself, which other threads keep mutating under a private lock.
    ''' </summary>
    Public ReadOnly Property Terminals() As Dictionary(Of UInt16, LivewireTerminal)
        Get
            Return _Terminals
        End Get
    End Property

#Region " Send "
    ''' <summary>
    ''' Wraps msg in an RUDP packet with a fresh sequence number. It sends through the port-4000
    ''' socket, so it throws once Close has run.
    ''' </summary>
    Private Sub _SendMessageOutgoing(ByVal msg As CMsgPacket, ByVal dest As IPEndPoint)

        ' Wraps from UInt32.MaxValue back to 1, so the sequence never carries 0.
        If _RudpSeq = UInt32.MaxValue Then
            _RudpSeq = 1
        Else
            _RudpSeq += 1
        End If

        Dim msgData As Byte() = msg.ToBytes

        Dim rudpPacket As New RUDPPacket(&H3, &H0, 2, 7, _RudpSeq, 0, 0, 0, msgData)

        Dim data = rudpPacket.ToBytes
        Log.WriteVerbose("Sending:  {0} - {1}", rudpPacket.ToString, msg.ToString)

        _UdpClientAudio.Send(data, data.Length, dest)

    End Sub

#Region " Send - NEST messages "

    Public Sub SendSourceAllocated(ByVal psid As UInt32, ByVal nodeAddress As IPAddress, ByVal allocatedAddress As IPEndPoint)

        Dim outer As New CMsgPacket("NEST")

        Dim inner As New CMsgPacket("WRIN")

        Dim ipBytes() As Byte = allocatedAddress.Address.GetAddressBytes
        ' BitConverter yields the port in host byte order, least significant byte first on a
        ' little-endian host.
        Dim portBytes() As Byte = BitConverter.GetBytes(CType(allocatedAddress.Port, UInt16))

        Dim aBytes(7) As Byte

        ' The two halves of the address are each stored with their bytes swapped, with the port
        ' bytes between them.
        aBytes(0) = ipBytes(1)
        aBytes(1) = ipBytes(0)
        aBytes(2) = portBytes(0)
        aBytes(3) = portBytes(1)
        aBytes(4) = ipBytes(3)
        aBytes(5) = ipBytes(2)
        aBytes(6) = 2
        aBytes(7) = 0

        Dim busy = BitConverter.ToUInt64(aBytes, 0)

        inner.Values.Add("PSID", psid)
        inner.Values.Add("BUSY", busy)

        outer.Values.Add("S001", inner)

        _SendMessageOutgoing(outer, New IPEndPoint(nodeAddress, 4000))
    End Sub

    ''' <summary>
    ''' Sends the same PSID with BUSY set to zero. The allocated endpoint, packed exactly as in
    ''' SendSourceAllocated, goes into a second value whose key is built from four fixed bytes.
    ''' </summary>
    Public Sub SendSourceReleased(ByVal psid As UInt32, ByVal nodeAddress As IPAddress, ByVal allocatedAddress As IPEndPoint)

        Dim outer As New CMsgPacket("NEST")

        Dim inner As New CMsgPacket("WRIN")

        Dim ipBytes() As Byte = allocatedAddress.Address.GetAddressBytes
        Dim portBytes() As Byte = BitConverter.GetBytes(CType(allocatedAddress.Port, UInt16))

        Dim aBytesBusyFader As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
        Dim aBytesAllocatedAddress As Byte() = {ipBytes(1), ipBytes(0), portBytes(0), portBytes(1), ipBytes(3), ipBytes(2), 2, 0}

        Dim busy = BitConverter.ToUInt64(aBytesBusyFader, 0)
        Dim fader = BitConverter.ToUInt64(aBytesAllocatedAddress, 0)

        inner.Values.Add("PSID", psid)
        inner.Values.Add("BUSY", busy)

        outer.Values.Add("S001", inner)

        outer.Values.Add(Encoding.Default.GetString(New Byte() {255, 255, 255, 254}), fader)

        _SendMessageOutgoing(outer, New IPEndPoint(nodeAddress, 4000))
    End Sub

    ''' <summary>
    ''' Describes one local source for SendFullAdvertisement; each field maps to one value of the
    ''' source's entry on the wire.
    ''' </summary>
    Public Structure Source

        Public Sub New(ByVal primarySourceId As UInt32, ByVal shareable As Byte, ByVal sourceAddress As IPAddress, ByVal fast As Byte, ByVal backfeedAddress As IPAddress, ByVal lwProtocolId As UInt32, ByVal sourceName As String)
            Me.PrimarySourceId = primarySourceId
            Me.Shareable = shareable
            Me.SourceAddress = sourceAddress
            Me.FAST = fast
            ' FASM, BAST, BASM and LWPLSenable are fixed by this constructor; the caller supplies
            ' only the other fields.
            Me.FASM = 2
            Me.BackfeedAddress = backfeedAddress
            Me.BAST = 1
            Me.BASM = 0
            Me.LWProtocolId = lwProtocolId
            Me.LWPLSenable = 0
            Me.SourceName = sourceName
        End Sub

        Public PrimarySourceId As UInt32
        Public Shareable As Byte

        Public SourceAddress As IPAddress
        Public FAST As Byte
        Public FASM As Byte

        Public BackfeedAddress As IPAddress
        Public BAST As Byte
        Public BASM As Byte

        Public LWProtocolId As UInt32
        Public LWPLSenable As Byte

        Public SourceName As String
    End Structure

    ''' <summary>
    ''' Broadcasts a full advertisement to the multicast group. It has one TERM block and one entry
    ''' per source, numbered S001, S002 and so on in array order, and the TERM block is added after
    ''' them.
    ''' </summary>
    Public Sub SendFullAdvertisement(ByVal advertisementVersion As UInt32, ByVal terminalIp As IPAddress, ByVal localIp As IPAddress, ByVal terminalName As String, ByVal sources() As Source)

        Dim bytes() As Byte = terminalIp.GetAddressBytes

        Dim msg As New CMsgPacket("NEST")

        msg.Values.Add("ADVT", CType(1, Byte))  'full advertisement
        msg.Values.Add("PVER", CType(2, UInt16))

        Dim inb() As Byte = terminalIp.GetAddressBytes
        Array.Reverse(inb)

        Dim i As Integer

        Dim term As New CMsgPacket("INDI")

        term.Values.Add("HWID", BitConverter.ToUInt16(inb, 0))
        term.Values.Add("ADVV", advertisementVersion)
        term.Values.Add("INIP", _UInt32FromIPAddress(localIp))
        ' Advertises port 4000 as the unicast port, which is where the audio socket listens and
        ' where READ requests arrive.
        term.Values.Add("UDPC", CType(4000, UInt16))
        ' NUMS must equal the number of entries sent, since receivers wait until that many S
        ' entries are buffered.
        term.Values.Add("NUMS", CType(sources.Length, UInt16))
        term.Values.Add("ATRN", _GetTerminatedByteArrayFromString(terminalName, 32))

        For Each sourceItem In sources
            i += 1

            Dim sNode As New CMsgPacket("INDI")

            sNode.Values.Add("PSID", sourceItem.PrimarySourceId)
            sNode.Values.Add("SHAB", sourceItem.Shareable)
            sNode.Values.Add("FSID", _UInt32FromIPAddress(sourceItem.SourceAddress))
            sNode.Values.Add("FAST", sourceItem.FAST)
            sNode.Values.Add("FASM", sourceItem.FASM)
            sNode.Values.Add("BSID", _UInt32FromIPAddress(sourceItem.BackfeedAddress))
            sNode.Values.Add("BAST", sourceItem.BAST)
            sNode.Values.Add("BASM", sourceItem.BASM)
            sNode.Values.Add("LPID", sourceItem.LWProtocolId)
            sNode.Values.Add("STPL", sourceItem.LWPLSenable)
            ' Source names are fixed at 16 bytes and terminal names at 32, padded or cut as
            ' _GetTerminatedByteArrayFromString does.
            sNode.Values.Add("PSNM", _GetTerminatedByteArrayFromString(sourceItem.SourceName, 16))

            msg.Values.Add(String.Format("S{0:000}", i), sNode)
        Next

        msg.Values.Add("TERM", term)

        _SendMessageOutgoing(msg, New IPEndPoint(MulticastAddress, 4001))

    End Sub

    ''' <summary>
    ''' Sends the TERM fields without ATRN or source entries. A receiver that does not yet know this
    ''' HWID replies with a full-advertisement request.
    ''' </summary>
    Public Sub SendShortAdvertisement(ByVal advertisementVersion As UInt32, ByVal terminalIp As IPAddress, ByVal localIp As IPAddress, ByVal terminalName As String, ByVal sourceCount As UInt16)
        Dim msg As New CMsgPacket("NEST")

        msg.Values.Add("ADVT", CType(2, Byte))  'short advertisement
        msg.Values.Add("PVER", CType(2, UInt16))

        Dim inb() As Byte = terminalIp.GetAddressBytes
        Array.Reverse(inb)

        Dim sTerm As New CMsgPacket("INDI")

        sTerm.Values.Add("HWID", BitConverter.ToUInt16(inb, 0))
        sTerm.Values.Add("ADVV", advertisementVersion)
        sTerm.Values.Add("INIP", _UInt32FromIPAddress(localIp))
        sTerm.Values.Add("UDPC", CType(4000, UInt16))
        sTerm.Values.Add("NUMS", sourceCount)

        msg.Values.Add("TERM", sTerm)

        _SendMessageOutgoing(msg, New IPEndPoint(MulticastAddress, 4001))
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Maps an address to a terminal name by its last two octets, the same HWID rule that
    ''' SendFullAdvertisement uses. It returns the address text when no terminal matches, and
    ''' Nothing only for a Nothing address.
    ''' </summary>
    Public Function ResolveTerminalName(ByVal busyAddress As IPAddress) As String
        If busyAddress Is Nothing Then Return Nothing

        Dim bytes = busyAddress.GetAddressBytes()
        Array.Reverse(bytes)
        Dim hw = BitConverter.ToUInt16(bytes, 0)

        ' The snapshot is taken without _TerminalsLock, so a concurrent add or remove can make
        ' CopyTo throw.
        Dim oTerminals(_Terminals.Count - 1) As LivewireTerminal
        _Terminals.Values.CopyTo(oTerminals, 0)

        For Each oTerminal In oTerminals
            If oTerminal.HardwareId = hw Then
                Return oTerminal.TerminalName
            End If
        Next

        Return busyAddress.ToString

    End Function
End Class
