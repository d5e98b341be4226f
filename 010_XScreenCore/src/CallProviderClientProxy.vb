Imports XScreen.Core.Data

Imports System.IO
Imports System.Threading
Imports System.Timers
Imports PhoneBOX.Audio
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Sockets
Imports VelroTo.Common
Imports VelroTo.Common.Extensions

''' <summary>
''' Server-side proxy for one connected client on a BinaryClient socket. Incoming bytes are
''' deserialized into commands, queued, and run on a dedicated background thread. Outgoing events go
''' through SendCommand, either directly or through an ordered outgoing queue drained on the thread
''' pool. A 30 second keep-alive timer raises ConnectionError when the client stops answering.
''' Server events and VirtualDevice/VirtualLine callbacks are forwarded to the client as StoC
''' commands.
''' </summary>
Public Class CallProviderClientProxy
    Implements IDisposable

#Region "Private member variables"

    ''' <summary>
    ''' Filled by _Client_Data on the socket thread and drained by ProcessIncomingCommandQueue.
    ''' Every access is guarded by _SyncLockObject.
    ''' </summary>
    Private _IncomingCommandQueue As New Queue(Of CtoSBaseCommand)
    ''' <summary>
    ''' Created with the field initializers, so it exists before the constructor starts it. It loops
    ''' until disposedValue becomes True.
    ''' </summary>
    Private _IncomingCommandQueueThread As New Thread(AddressOf ProcessIncomingCommandQueue)

    ' Move this into the dispose method
    Private _SignalMessageWaiting As New AutoResetEvent(False)

    ''' <summary>
    ''' Guards _IncomingCommandQueue only. The outgoing queue locks on its own instance instead.
    ''' </summary>
    Private _SyncLockObject As New Object()
    ''' <summary>
    ''' Milliseconds the socket thread sleeps after queueing each received command. At zero,
    ''' Thread.Sleep only gives up the rest of the time slice.
    ''' </summary>
    Private _IncomingCommandQueueInterval As Integer = 0

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set once in the constructor from the remote endpoint. Used as the log prefix through
    ''' ToString.
    ''' </summary>
    Public ReadOnly Name As String

#End Region

#Region "Private member variables"

    ''' <summary>
    ''' WithEvents lets _Client_Data and _Client_Disconnected handle this socket's events.
    ''' </summary>
    Private WithEvents _Client As BinaryClient
    ''' <summary>
    ''' WithEvents wires the Handles _Server.* methods below, which forward server events to this
    ''' client. Dispose sets this field to Nothing.
    ''' </summary>
    Private WithEvents _Server As CallProviderServer

    ''' <summary>
    ''' Unique per proxy instance. It is stamped as OwnerId on devices the client adds.
    ''' </summary>
    Private _ClientGuid As Guid = Guid.NewGuid
    ''' <summary>
    ''' Set by ProcessCommand whenever a CtoSEvents command arrives. Reset and awaited by KeepAlive
    ''' to decide whether the client is still answering.
    ''' </summary>
    Private _DataReceived As New AutoResetEvent(False)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Starts the keep-alive timer and the incoming queue thread straight away. Events from the
    ''' client can therefore be processed as soon as the proxy exists.
    ''' </summary>
    Public Sub New(ByVal client As BinaryClient, ByVal server As CallProviderServer)

        _Client = client
        _Server = server


        ' Needs a connected socket, because RemoteEndPoint is read here.
        Name = _Client.RemoteEndPoint.ToString

        _KeepAlive.Start()

        _IncomingCommandQueueThread.Name = String.Format("Incoming Command Queue")
        _IncomingCommandQueueThread.IsBackground = True
        _IncomingCommandQueueThread.Start()


    End Sub

#End Region

#Region "Events"

    Public Event Disconnected As EventHandler
    Public Event ConnectionError As EventHandler

#End Region

#Region "Public properties"
    ''' <summary>
    ''' Last accept-calls value forwarded by OnAcceptCallsChanged. It starts False, so a first
    ''' change to False is never forwarded.
    ''' </summary>
    Private _AcceptCalls As Boolean

    Public ReadOnly Property BinaryClient() As BinaryClient
        Get
            Return _Client
        End Get
    End Property

#End Region

#Region "Public Methods"

#Region "Methods extracted from LineFactory"

    ''' <summary>
    ''' Interval is 30000 ms. _KeepAlive_Elapsed stops the timer while it checks and restarts it
    ''' only after a successful reply.
    ''' </summary>
    Private WithEvents _KeepAlive As New System.Timers.Timer(30000)

#End Region

    ''' <summary>
    ''' Sends synchronously, not through the outgoing queue. The connection details reach the client
    ''' before this method returns.
    ''' </summary>
    Public Sub ConfirmConnected()
        Dim cs As String

        cs = CoreDataProvider.Instance.ConnectionString.ConnectionString

        ' Replace the (local) in the connection string with the local ip address. This allows the GUI to
        ' test the connection string on remote servers successfully (note system tray only starts if (local)
        ' is present and we have a local sql copy.
        Dim local As Integer = cs.IndexOf("(local)", StringComparison.OrdinalIgnoreCase)
        ' The replacement is applied only when "(local)" appears after the first character.
        ' Example: "Data Source=(local);..." has index 12, and the result is "Data Source=" +
        ' local IP + ";...".
        If local > 0 Then
            ' The offset 7 is the length of "(local)", so the token is dropped and the remainder
            ' is kept intact.
            cs = String.Format("{0}{1}{2}", cs.Substring(0, local), Globals.LocalIp.ToString, cs.Substring(local + 7))
        End If

        ' The connected event carries the server version, the rewritten connection string, the
        ' data group, the demo flag, the provider parameter and the licensing details.
        SendCommand(New StoCEvents(StoCEvents.MethodType.Connected,
                                   New ConnectedEventArgs(My.Application.Info.Version,
                                                          cs,
                                                          CoreDataProvider.DataGroup,
                                                         Globals.Demo,
                                                         _Server.ProviderSpecificParameter, Licensing.Name, Licensing.HD, Licensing.Lite, Licensing.MaxLines)))
    End Sub

    ''' <summary>
    ''' Sent synchronously to tell the client that the allowed number of buddies is already reached.
    ''' </summary>
    Public Sub AllBuddiesInUse(ByVal totalAllowedBuddies As Integer)
        SendCommand(New StoCEvents(StoCEvents.MethodType.AllBuddiesInUse, New BuddyInfoEventArgs(totalAllowedBuddies)))
    End Sub

    Public ReadOnly Property ClientGuid() As Guid
        Get
            Return _ClientGuid
        End Get
    End Property

    Public ReadOnly Property Server() As CallProviderServer
        Get
            Return _Server
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "Client " + Name
    End Function

    ''' <summary>
    ''' Read by the incoming queue thread as its loop condition.
    ''' </summary>
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Disposing True also stops the keep-alive timer. Both paths close the socket and clear
    ''' _Server.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _KeepAlive.Stop()
            End If

            ' Closing the socket is expected to raise _Client.Disconnected, which is forwarded as
            ' Disconnected.
            _Client.close()
            _Server = Nothing

            ' Set before signalling so the woken queue thread sees disposal, leaves its loop and
            ' closes the wait handle.
            Me.disposedValue = True
            _SignalMessageWaiting.Set()

        End If
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Body of the incoming queue thread. Each pass drains the queue under the lock one command at
    ''' a time, then waits up to 10 s for a signal before checking again.
    ''' </summary>
    Private Sub ProcessIncomingCommandQueue()
        Dim signaled As Boolean

        Try
            ' The outer loop ends only after Dispose. The Finally below then releases the wait
            ' handle.
            While Not Me.disposedValue
                Try
                    ' Inner loop runs until the queue is empty, which jumps to SignalWaiting, or
                    ' until a command throws.
                    While True
                        Dim cmd As CtoSBaseCommand = Nothing

                        SyncLock _SyncLockObject
                            ' An empty queue skips straight to the wait, so the lock is never held
                            ' while waiting.
                            If _IncomingCommandQueue.Count = 0 Then
                                GoTo SignalWaiting
                            End If

                            ' signaled holds the last WaitOne result. Items found after a 10 s
                            ' timeout are logged once, then treated as signaled until the next
                            ' wait.
                            If Not signaled Then
                                signaled = True
                                Log.General.WriteWarning("ProcessIncomingCommandQueue {0} - message(s) waiting but not signaled")
                            End If

                            ' Dequeued inside the lock. The command itself runs outside it, so
                            ' _Client_Data is not blocked while a command executes.
                            cmd = _IncomingCommandQueue.Dequeue()
                        End SyncLock

                        If cmd Is Nothing Then
                            Log.General.WriteWarning("ProcessIncomingCommandQueue {0} - incoming message is nothing", cmd)
                            Continue While
                        End If

                        Log.General.WriteLine(String.Format("Processing queued command {0} - current queue count {1}", cmd, _IncomingCommandQueue.Count))

                        ' Dispatch is by runtime type: device commands, then line commands, then
                        ' everything else goes to ProcessCommand.
                        If TypeOf cmd Is CtoSDeviceCommand Then
                            ProcessDeviceCommand(cmd)

                        ElseIf TypeOf cmd Is CtoSLineCommand Then
                            ProcessLineCommand(cmd)

                        Else
                            ProcessCommand(cmd)
                        End If

                        Log.General.WriteVerbose(String.Format("Finished processing queued command {0}", cmd))
                    End While
                Catch e As Exception
                    ' A throwing command is logged and the inner loop ends. Remaining queued
                    ' commands wait for the next signal or the 10 s timeout.
                    Log.General.WriteError(e.ToString())
                End Try

SignalWaiting:
                ' Auto-reset event, so one Set wakes one wait. Enqueues that happen while a batch
                ' is draining are caught by the next drain.
                signaled = _SignalMessageWaiting.WaitOne(10000, False)
                Log.General.WriteLine("{0} - Signal received", ToString)
            End While
        Catch e As Exception
            Log.General.WriteError(e.ToString())
        Finally
            ' Runs on the queue thread only after the loop ends, so no further WaitOne follows the
            ' Close.
            _SignalMessageWaiting.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the socket's receive path. It only deserializes and queues, leaving execution to the
    ''' queue thread.
    ''' </summary>
    Private Sub _Client_Data(ByVal client As BinaryClient, ByVal bytes() As Byte) Handles _Client.Data
        Try
            Dim cmd As CtoSBaseCommand
            Dim received As Object

            Using mstream As New MemoryStream(bytes)
                ' CommandSerializationBinder decides how type names in the stream are resolved
                ' during deserialization.
                Dim bf As New BinaryFormatter With {.Binder = New CommandSerializationBinder()}

                received = bf.Deserialize(mstream, Nothing)
            End Using

            ' Objects that are not CtoSBaseCommand are logged and dropped.
            cmd = TryCast(received, CtoSBaseCommand)

            If Not cmd Is Nothing Then
                RemotingServer.clientLog.WriteLine(String.Format("Queueing received command {0} ({1} bytes)", cmd, bytes.Length))

                SyncLock _SyncLockObject
                    _IncomingCommandQueue.Enqueue(cmd)
                End SyncLock
                ' Signalled after the lock is released so the queue thread can take the lock
                ' immediately.
                _SignalMessageWaiting.Set()

                Thread.Sleep(_IncomingCommandQueueInterval)
            Else
                RemotingServer.clientLog.WriteWarning(String.Format("{0} - Received data type not known - {1}", ToString, received.ToString))
            End If
        Catch e As Exception
            RemotingServer.clientLog.WriteError("{0} - {1}", ToString, e.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Only logs and re-raises. Cleanup is left to whoever handles Disconnected.
    ''' </summary>
    Private Sub _Client_Disconnected(ByVal client As BinaryClient) Handles _Client.Disconnected
        Log.General.WriteLine("{0} - disconnected", ToString)

        RaiseEvent Disconnected(Me, EventArgs.Empty)


    End Sub

    ''' <summary>
    ''' Serializes the command with BinaryFormatter and writes it to the socket on the calling
    ''' thread. Sends never overlap, and any socket error is logged here and not thrown to the
    ''' caller.
    ''' </summary>
    Public Sub SendCommand(ByVal command As Object)
        ' A Static local in an instance method is kept per instance, so this serializes sends per
        ' proxy. Direct sends, queued sends and recording chunks all pass through it.
        Static _SyncCommandSend As New Object

        ' The null check comes before the Try, so a null command throws to the caller instead of
        ' being logged.
        If command Is Nothing Then
            Throw New ArgumentNullException("command")
        End If

        Try
            SyncLock _SyncCommandSend

                Select Case True

                    Case TypeOf command Is StoCLineCommand
                        Dim cmd As StoCLineCommand = DirectCast(command, StoCLineCommand)

                        If cmd.Type = StoCLineCommand.MethodType.StateChanged Then
                            Console.WriteLine("")
                        End If

                End Select

                ' The stream length logged next is the exact byte count passed to sendData.
                Using mstream As New MemoryStream()
                    Dim bf As New BinaryFormatter()

                    bf.Serialize(mstream, command)

                    RemotingServer.clientLog.WriteVerbose("{0} - Send    :'{1}' ({2} bytes)", ToString, command, mstream.Length)

                    _Client.sendData(mstream.ToArray)
                End Using
            End SyncLock


        Catch e As IOException
            RemotingServer.clientLog.WriteError("{0} - SendCommand - {1} - {2}", ToString, command, e.Message)

            ' Only an IOException wrapping a SocketException raises ConnectionError. Other
            ' failures are logged only.
            If e.InnerException IsNot Nothing Then
                Dim socketException As SocketException = TryCast(e.InnerException, SocketException)

                If socketException IsNot Nothing Then
                    Log.General.WriteLine("Signaling connection error")
                    OnConnectionError()
                End If
            End If
        Catch e As Exception
            RemotingServer.clientLog.WriteError("{0} - SendCommand - {1} - {2}", ToString, command, e.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Queues the command and returns without waiting for the send. The client receives commands in
    ''' enqueue order because only one drain runs at a time.
    ''' </summary>
    Public Sub SendAsyncCommand(ByVal command As StoCBaseCommand)
        If command Is Nothing Then
            Throw New ArgumentNullException("command")
        End If

        ' Throws on a missing client here, on the caller's thread, instead of inside the thread
        ' pool worker.
        If _Client Is Nothing Then
            Throw New ApplicationException("Client is null")
        End If

        ' The queue instance is its own lock and also guards _OutgoingCommandSending.
        SyncLock _OutgoingCommandQueue
            _OutgoingCommandQueue.Enqueue(command)
            ' A drain is already running and will pick this command up, so no second worker is
            ' started.
            If _OutgoingCommandSending Then
                Return
            End If
            _OutgoingCommandSending = True
        End SyncLock

        ' Queued outside the lock. The flag was set inside it, so at most one worker is scheduled
        ' at a time.
        ThreadPool.QueueUserWorkItem(AddressOf SendOutgoingCommands)

    End Sub

    Private _OutgoingCommandQueue As New Queue(Of StoCBaseCommand)
    ''' <summary>
    ''' True from the moment a worker is scheduled until it finds the queue empty.
    ''' </summary>
    Private _OutgoingCommandSending As Boolean

    ''' <summary>
    ''' Thread pool worker that sends queued commands one by one until the queue is empty.
    ''' </summary>
    Private Sub SendOutgoingCommands(ByVal state As Object)
        While True
            Dim command As StoCBaseCommand
            SyncLock _OutgoingCommandQueue
                If _OutgoingCommandQueue.Count = 0 Then
                    ' The flag is cleared in the same lock that found the queue empty. A
                    ' concurrent SendAsyncCommand therefore either lands before this check or
                    ' starts a new worker.
                    _OutgoingCommandSending = False
                    Return
                End If
                command = _OutgoingCommandQueue.Dequeue()
            End SyncLock
            ' Sent outside the queue lock, so callers can keep enqueueing while a slow socket
            ' write is in progress.
            SendCommand(command)
        End While
    End Sub

    ''' <summary>
    ''' Raised from the socket send path and the keep-alive timer. Handler exceptions are logged so
    ''' they do not reach those callers.
    ''' </summary>
    Private Sub OnConnectionError()
        Try
            Log.General.WriteLine("{0} - connection error", ToString)

            RaiseEvent ConnectionError(Me, EventArgs.Empty)

        Catch e As Exception
            RemotingServer.clientLog.WriteError("{0} - {1}", ToString, e.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Elapsed handler on a timer thread. Two keep-alive failures in a row raise ConnectionError
    ''' and leave the timer stopped.
    ''' </summary>
    Private Sub _KeepAlive_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _KeepAlive.Elapsed

        ' Stopped first so a slow check of up to about 10 s cannot overlap the next tick.
        _KeepAlive.Stop()

        Try
            ' A first missed reply is retried once. Only the second miss counts as a lost
            ' connection.
            If Not KeepAlive() Then
                RemotingServer.clientLog.WriteWarning(String.Format("{0} - No response to keep alive - resending", ToString))

                If Not KeepAlive() Then
                    RemotingServer.clientLog.WriteWarning(String.Format("{0} - No response to keep alive", ToString))
                    ' The timer is not restarted on this path. Keep-alives stop until a new timer
                    ' start.
                    OnConnectionError()
                Else
                    _KeepAlive.Start()
                End If
            Else
                _KeepAlive.Start()
            End If
        Catch ex As SocketException
            RemotingServer.clientLog.WriteWarning(String.Format("{0} - Failed to send keep alive - {1}", ToString, ex.Message))
            OnConnectionError()
        Catch ex As Exception
            RemotingServer.clientLog.WriteWarning(String.Format("{0} - Failed to send keep alive - {1}", ToString, ex.ToString))
            Log.General.WriteError(ex.ToString)
            OnConnectionError()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True if any CtoSEvents command arrives within 5 s of sending the keep-alive, not
    ''' only a KeepAliveResponse.
    ''' </summary>
    Private Function KeepAlive() As Boolean
        ' Reset before sending so an earlier arrival cannot satisfy this wait.
        _DataReceived.Reset()

        RemotingServer.clientLog.WriteLine("{0} - Sending keep alive", ToString)

        SendCommand(New StoCEvents(StoCEvents.MethodType.KeepAlive, EventArgs.Empty))

        If _DataReceived.WaitOne(5000, False) Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Thread pool worker for the general CtoSEvents commands queued by ProcessCommand. Several of
    ''' these can run at the same time and finish out of order.
    ''' </summary>
    Private Sub ProcessCommandAsync(ByVal state As Object)
        Try
            Dim cmd As CtoSEvents = DirectCast(state, CtoSEvents)

            Select Case cmd.Type
                Case CtoSEvents.MethodType.AcceptCalls
                    _Server.SetAcceptCalls(CType(cmd.e, AcceptCallsChangedEventArgs))

                Case CtoSEvents.MethodType.AddDevice
                    Dim deviceEventArgs As DeviceEventArgs = CType(cmd.e, DeviceEventArgs)
                    ' Tags the device with this proxy's ClientGuid so the server can tell which
                    ' client owns it.
                    deviceEventArgs.VirtualDevice.OwnerId = ClientGuid
                    ' Outside the XScreen flavour, every device is added as a plain buddy device.
                    ' Inside it, VSet devices and VoIP devices go through separate server calls.
                    If Globals.ApplicationFlavour <> IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                        _Server.AddBuddyDevice(Me, deviceEventArgs.VirtualDevice, deviceEventArgs.Visible)
                    Else
                        If deviceEventArgs.VirtualDevice.IsVSet() Then
                            _Server.AddBuddyVSetDevice(Me, deviceEventArgs.VirtualDevice, False)
                        Else
                            _Server.AddBuddyVoipDevice(Me, deviceEventArgs.VirtualDevice)
                        End If
                    End If

                Case CtoSEvents.MethodType.CallLogEntryChanged
                    Dim el As CallLogEventArgs = CType(cmd.e, CallLogEventArgs)
                    _Server.CallLogEntryChanged(el.DbCallGuid, el.SendingGuid, el.PropertyName, el.PropertyValue)
                    ' The server handles the change and notifies others, and the stored call
                    ' property is updated as well.
                    [Call].UpdateCallProperty(el.DbCallGuid, el.PropertyName, el.PropertyValue)

                Case CtoSEvents.MethodType.Chat
                    Dim chatInfo As ChatEventArgs = CType(cmd.e, ChatEventArgs)
                    _Server.Chat(chatInfo.Guid, chatInfo.Sender, chatInfo.Name, chatInfo.Text)

                Case CtoSEvents.MethodType.DirectoryEntryChanged
                    _Server.DirectoryEntryChanged(CType(cmd.e, DirectoryEntryEventArgs))

                Case CtoSEvents.MethodType.Disconnect
                    ' _Server is Nothing after Dispose, and then this case does nothing.
                    If _Server IsNot Nothing Then
                        _Server.DisconnectBuddy(Me, True)
                        Return
                    End If

                Case CtoSEvents.MethodType.MakeDemoCall
                    Dim demoCallInfo As MakeDemoCallsEventArgs = CType(cmd.e, MakeDemoCallsEventArgs)
                    _Server.MakeDemoCall(demoCallInfo.Number)

                Case CtoSEvents.MethodType.RequestLinesAndDevices
                    _Server.SendLinesAndDevicesToBuddy(Me)

                Case CtoSEvents.MethodType.RequestCallProviderDirectory
                    _Server.SendCallProviderDirectoryToBuddy(Me)

                Case CtoSEvents.MethodType.Drop
                    Dim eventargs As GuidCommandEventArgs = CType(cmd.e, GuidCommandEventArgs)
                    _Server.DropCall(eventargs.Guid)

                Case CtoSEvents.MethodType.Lock
                    Dim eventargs As GuidCommandEventArgs = CType(cmd.e, GuidCommandEventArgs)
                    _Server.LockCall(eventargs.Guid)

                Case CtoSEvents.MethodType.CallProviderDirectoryChange
                    Dim eventargs As CallProviderDirectoryChangedEventArgs = CType(cmd.e, CallProviderDirectoryChangedEventArgs)
                    ' The directory entry is changed first. The whole directory is then pushed to
                    ' every buddy, whatever the reason.
                    Select Case eventargs.Reason
                        Case CallProviderDirectoryChangedEventArgs.CallProviderDirectoryChangeType.Create
                            _Server.AddCallProviderDirectoryEntry(eventargs.Entry)
                        Case CallProviderDirectoryChangedEventArgs.CallProviderDirectoryChangeType.Delete
                            _Server.DeleteCallProviderDirectoryEntry(eventargs.Id)
                        Case CallProviderDirectoryChangedEventArgs.CallProviderDirectoryChangeType.Update
                            _Server.UpdateCallProviderDirectoryEntry(eventargs.Entry)
                    End Select
                    _Server.SendCallProviderDirectoryToBuddies()

                Case Else
                    Log.General.WriteError("{0} - ProcessCommand - unknown command type - {1}", ToString, cmd.Type)
                    Exit Sub
            End Select


        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the incoming queue thread. Keep-alive traffic is handled inline, and every other
    ''' event is handed to the thread pool.
    ''' </summary>
    Public Sub ProcessCommand(ByVal command As CtoSEvents)
        ' Any CtoSEvents command counts as proof of life for KeepAlive.
        _DataReceived.Set()

        ' A KeepAlive from the client is answered through the outgoing queue, so the reply keeps
        ' its place among other queued sends.
        Select Case command.Type
            Case CtoSEvents.MethodType.KeepAlive
                SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.KeepAliveResponse, EventArgs.Empty))
                Return

            Case CtoSEvents.MethodType.KeepAliveResponse
                Return
        End Select

        ThreadPool.QueueUserWorkItem(AddressOf ProcessCommandAsync, command)
    End Sub

    ''' <summary>
    ''' Runs inline on the incoming queue thread, so device commands are executed one at a time in
    ''' arrival order. Exceptions reach the queue loop's catch.
    ''' </summary>
    Private Sub ProcessDeviceCommand(ByVal command As CtoSDeviceCommand)
        Select Case command.Type
            Case CtoSDeviceCommand.MethodType.Answer
                Dim answerEventArgs As LineDeviceAudioEventArgs = CType(command.e, LineDeviceAudioEventArgs)
                ' The client-device variants carry the client's local and mapped audio endpoints.
                ' The ServerDevice variants below address server devices and pass only the device
                ' and line GUIDs.
                _Server.Answer(answerEventArgs.LineGuid, command.ObjectGuid, answerEventArgs.LocalAudioEndpoint, answerEventArgs.MappedAudioEndpoint)
            Case CtoSDeviceCommand.MethodType.Dial
                Dim dialEventArgs As LineDialEventArgs = CType(command.e, LineDialEventArgs)
                ' SendDialResult is passed as the callback, so the dial outcome is sent back to
                ' the client through the outgoing queue.
                _Server.Dial(command.ObjectGuid, dialEventArgs.lineGUID, dialEventArgs.number, dialEventArgs.localAudioEndpoint, dialEventArgs.mappedAudioEndpoint, AddressOf SendDialResult, dialEventArgs.codec)
            Case CtoSDeviceCommand.MethodType.TransferFromLine
                Dim transferEventArgs As LineDeviceAudioEventArgs = CType(command.e, LineDeviceAudioEventArgs)
                _Server.Transfer(transferEventArgs.LineGuid, command.ObjectGuid, transferEventArgs.LocalAudioEndpoint, transferEventArgs.MappedAudioEndpoint)

            Case CtoSDeviceCommand.MethodType.Unhold
                Dim unholdEventArgs As LineDeviceAudioEventArgs = CType(command.e, LineDeviceAudioEventArgs)
                _Server.UnHold(unholdEventArgs.LineGuid, command.ObjectGuid, unholdEventArgs.LocalAudioEndpoint, unholdEventArgs.MappedAudioEndpoint)
            Case CtoSDeviceCommand.MethodType.ServerDeviceAnswer
                Dim answerEventArgs As LineDeviceAudioEventArgs = CType(command.e, LineDeviceAudioEventArgs)
                _Server.Answer(command.ObjectGuid, answerEventArgs.LineGuid)

            Case CtoSDeviceCommand.MethodType.ServerDeviceAnswerNext
                _Server.AnswerNext(command.ObjectGuid)
            Case CtoSDeviceCommand.MethodType.ServerDeviceDial
                Dim dialEventArgs As LineDialEventArgs = CType(command.e, LineDialEventArgs)
                _Server.DialLine(command.ObjectGuid, dialEventArgs.lineGUID, dialEventArgs.number, AddressOf SendDialResult, dialEventArgs.codec)
            Case CtoSDeviceCommand.MethodType.ServerDeviceReinviteCall
                Dim inviteEventArgs As CallAudioEventArgs = CType(command.e, CallAudioEventArgs)
                _Server.ReinviteCall(Me, inviteEventArgs)

            Case CtoSDeviceCommand.MethodType.ServerDeviceTransferFromLine
                Dim transferEventArgs As LineDeviceAudioEventArgs = CType(command.e, LineDeviceAudioEventArgs)
                _Server.TransferLine(command.ObjectGuid, transferEventArgs.LineGuid)

            Case CtoSDeviceCommand.MethodType.ServerDeviceUnhold
                Dim unholdEventArgs As LineDeviceAudioEventArgs = CType(command.e, LineDeviceAudioEventArgs)
                _Server.UnHold(command.ObjectGuid, unholdEventArgs.LineGuid)

            Case CtoSDeviceCommand.MethodType.FaderStateChanged
                Dim e As FaderStateChangedEventArgs = CType(command.e, FaderStateChangedEventArgs)
                _Server.ClientDevice_FaderStateChanged(command.ObjectGuid, e)

            ' Both download cases reply RecordingNotAvailable right away when no recording file
            ' exists. Otherwise the audio is sent in parts from the thread pool.
            Case CtoSDeviceCommand.MethodType.DownloadAudio

                Dim e As CallRecordingEventArgs = CType(command.e, CallRecordingEventArgs)

                If Not GetAudio(command) Then
                    SendAsyncCommand(New StoCDeviceCommand(command.ObjectGuid, StoCDeviceCommand.MethodType.RecordingNotAvailable, e))
                End If

            Case CtoSDeviceCommand.MethodType.RequestCallLogAudio
                Dim e As CallRecordingEventArgs = CType(command.e, CallRecordingEventArgs)

                If Not GetAudio(command) Then
                    SendAsyncCommand(New StoCDeviceCommand(command.ObjectGuid, StoCDeviceCommand.MethodType.RecordingNotAvailable, e))
                End If

            Case CtoSDeviceCommand.MethodType.ConferenceModeChanged
                Dim e As ConferenceModeEventArgs = CType(command.e, ConferenceModeEventArgs)
                ' The device's mode is stored first, then the server notifies others. The Item
                ' lookup throws if the GUID is not in Devices.
                _Server.Devices.Item(command.ObjectGuid).ConferenceMode = e.ConferencingOn
                _Server.OnConferenceModeChanged(command.ObjectGuid, e)

            Case CtoSDeviceCommand.MethodType.SendDTMF
                Dim e As DTMFEventArgs = CType(command.e, DTMFEventArgs)
                Dim device As VirtualDevice = _Server.Devices.Item(command.ObjectGuid)

                _Server.SendDTMF(e.key, e.linenumber, device)
            Case Else
                Log.General.WriteError("{0} - ProcessDeviceCommand - unknown command type - {1}", ToString, command.Type)
        End Select

    End Sub
    ''' <summary>
    ''' Runs inline on the queue thread like device commands. Unknown types are logged and otherwise
    ''' ignored.
    ''' </summary>
    Private Sub ProcessLineCommand(ByVal command As CtoSLineCommand)
        Select Case command.Type
            Case CtoSLineCommand.MethodType.PhoneCallPropertyChanged
                Dim e As CallLogEventArgs = CType(command.e, CallLogEventArgs)
                _Server.OnClientLinePhoneCallPropertyChanged(command.ObjectGuid, e)

            Case CtoSLineCommand.MethodType.Hold
                _Server.HoldLine(command.ObjectGuid)

            Case CtoSLineCommand.MethodType.Reinvite
                Dim e As CallAudioEventArgs = CType(command.e, CallAudioEventArgs)
                _Server.ReinviteCall(Me, e)

            Case CtoSLineCommand.MethodType.SetDialCli
                Dim e As SetDialingCliEventArgs = CType(command.e, SetDialingCliEventArgs)
                ' Sets the dialling CLI directly on the line looked up by the command's
                ' ObjectGuid.
                _Server.Lines.Item(command.ObjectGuid).OnSetDialingCli(e.Cli)

            Case Else
                Log.General.WriteError("{0} - ProcessLineCommand - unknown command type - {1}", ToString, command.Type)
        End Select

    End Sub

    ''' <summary>
    ''' Forwards to OnAcceptCallsChanged, which drops repeats of the current value.
    ''' </summary>
    Private Sub _Server_AcceptCallsChanged(ByVal sender As Object, ByVal e As AcceptCallsChangedEventArgs) Handles _Server.AcceptCallsChanged
        OnAcceptCallsChanged(Me, e)
    End Sub

    Private Sub _Server_CallLogEntry(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _Server.CallLogEntry
        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.CallLogEntry, e))
    End Sub

    Private Sub _Server_ChatReceived(ByVal sender As Object, ByVal e As ChatEventArgs) Handles _Server.ChatReceived
        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.ChatReceived, e))
    End Sub

    Private Sub _Server_DirectoryEntry(ByVal sender As Object, ByVal e As DirectoryEntryEventArgs) Handles _Server.DirectoryEntry
        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.DirectoryEntry, e))
    End Sub

    Private Sub _Server_LineAdded(ByVal sender As Object, ByVal e As LineEventArgs) Handles _Server.LineAdded
        OnLineAdded(e)
    End Sub
    ''' <summary>
    ''' Callback given to the server's dial methods. The result is addressed to the device GUID it
    ''' carries.
    ''' </summary>
    Private Sub SendDialResult(ByVal e As DialResultEventArgs)
        SendAsyncCommand(New StoCDeviceCommand(e.DeviceGuid, StoCDeviceCommand.MethodType.DialResult, e))
    End Sub


    Private Sub _Server_LinesCleared(ByVal sender As Object, ByVal e As EventArgs) Handles _Server.LinesCleared
        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.LinesCleared, e))
    End Sub

    ''' <summary>
    ''' Sends one global AcceptCallsChanged event and then one line command per server line.
    ''' Example: with 3 lines a real change produces 4 queued sends, while a repeat produces none.
    ''' </summary>
    Public Sub OnAcceptCallsChanged(ByVal sender As Object, ByVal e As AcceptCallsChangedEventArgs)
        If e.AcceptCalls = _AcceptCalls Then
            Return
        End If

        _AcceptCalls = e.AcceptCalls

        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.AcceptCallsChanged, e))

        For Each line As VirtualLine In _Server.Lines.Values
            SendAsyncCommand(New StoCLineCommand(line.GUID, StoCLineCommand.MethodType.AcceptCallsChanged, e))
        Next
    End Sub

    Public Sub OnLineAdded(ByVal e As LineEventArgs)
        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.LineAdded, e))
    End Sub

    Public Sub AddServerDevice(ByVal e As DeviceEventArgs)
        SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.DeviceAdded, e))
    End Sub
    ''' <summary>
    ''' Asks the client to dial on its own device. The endpoints are Nothing because the client
    ''' supplies its own.
    ''' </summary>
    Public Sub ClientDeviceDialLine(ByVal deviceGuid As Guid, ByVal lineGuid As Guid, ByVal number As String, ByVal dialResult As CallProvider.DialResultDelegate, ByVal codecDefinition As CodecDefinition)
        SendAsyncCommand(New StoCDeviceCommand(deviceGuid, StoCDeviceCommand.MethodType.ClientDeviceDial, New LineDialEventArgs(lineGuid, number, Nothing, Nothing, codecDefinition)))
    End Sub
    Public Sub ClientDeviceUnHold(ByVal deviceGuid As Guid, ByVal lineGuid As Guid)
        SendAsyncCommand(New StoCDeviceCommand(deviceGuid, StoCDeviceCommand.MethodType.ClientDeviceUnhold, New LineDeviceAudioEventArgs(lineGuid, Nothing, Nothing)))
    End Sub

    Public Sub ClientDeviceAnswer(ByVal deviceGuid As Guid, ByVal lineGuid As Guid)
        SendAsyncCommand(New StoCDeviceCommand(deviceGuid, StoCDeviceCommand.MethodType.ClientDeviceAnswer, New LineDeviceAudioEventArgs(lineGuid, Nothing, Nothing)))
    End Sub

    Public Sub ClientDeviceAnswerNext(ByVal deviceGuid As Guid)
        SendAsyncCommand(New StoCDeviceCommand(deviceGuid, StoCDeviceCommand.MethodType.ClientDeviceAnswerNext, EventArgs.Empty))
    End Sub

    ''' <summary>
    ''' Resolves the call GUID to its line. If no line holds the call, nothing is sent.
    ''' </summary>
    Public Sub ClientDeviceTransferFromDevice(ByVal destinationDeviceGuid As Guid, ByVal callGuid As Guid)
        Dim line As VirtualLine = DirectCast(_Server, CallProvider).FindLine(callGuid)

        If line IsNot Nothing Then
            ClientDeviceTransferFromLine(destinationDeviceGuid, line.GUID)
        End If
    End Sub

    Public Sub ClientDeviceTransferFromLine(ByVal destinationDeviceGuid As Guid, ByVal lineGuid As Guid)
        SendAsyncCommand(New StoCDeviceCommand(destinationDeviceGuid, StoCDeviceCommand.MethodType.ClientDeviceTransferFromLine, New LineDeviceAudioEventArgs(lineGuid, Nothing, Nothing)))
    End Sub

    ''' <summary>
    ''' These On* handlers take the sender as a VirtualDevice or VirtualLine and address the command
    ''' to its GUID. A sender of another type throws InvalidCastException.
    ''' </summary>
    Public Sub ClientDeviceReinviteCall(ByVal sender As Object, ByVal e As CallAudioEventArgs)
        Dim vd As VirtualDevice = DirectCast(sender, VirtualDevice)
        SendAsyncCommand(New StoCDeviceCommand(vd.GUID, StoCDeviceCommand.MethodType.ClientDeviceReinviteCall, e))
    End Sub

    Public Sub OnDeviceFaderStateChanged(ByVal sender As Object, ByVal e As FaderStateChangedEventArgs)
        Dim vd As VirtualDevice = DirectCast(sender, VirtualDevice)
        SendAsyncCommand(New StoCDeviceCommand(vd.GUID, StoCDeviceCommand.MethodType.FaderStateChanged, e))
    End Sub
    Public Sub OnDeviceConnectionStateChanged(ByVal sender As Object, ByVal e As DeviceConnectionStateChangedEventArgs)
        Dim vd As VirtualDevice = DirectCast(sender, VirtualDevice)

        SendAsyncCommand(New StoCDeviceCommand(vd.GUID, StoCDeviceCommand.MethodType.DeviceConnectionStateChanged, e))
    End Sub
    Public Sub OnDeviceSessionAdded(ByVal sender As Object, ByVal e As SessionAddedEventArgs)

        Dim vd As VirtualDevice = DirectCast(sender, VirtualDevice)
        SendAsyncCommand(New StoCDeviceCommand(vd.GUID, StoCDeviceCommand.MethodType.SessionAdded, e))
    End Sub

    Public Sub OnDeviceSessionRemoved(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs)
        Dim vd As VirtualDevice = DirectCast(sender, VirtualDevice)
        SendAsyncCommand(New StoCDeviceCommand(vd.GUID, StoCDeviceCommand.MethodType.SessionRemoved, e))
    End Sub

    Public Sub OnLineSessionAdded(ByVal sender As Object, ByVal e As LineEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.SessionAdded, New NewCallEventArgs(e.Session)))
    End Sub


    Public Sub OnLineSessionRemoving(ByVal sender As Object, ByVal e As EventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.SessionRemoving, e))
    End Sub

    Public Sub OnLineStateChanged(ByVal sender As Object, ByVal e As VirtualLineStateChangeEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.StateChanged, e))
        ' Blocks the thread that raised the state change for 30 ms after queueing, which spaces
        ' out consecutive state updates.
        System.Threading.Thread.Sleep(30)
    End Sub

    Public Sub OnLineSessionEstablished(ByVal sender As Object, ByVal e As EventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.SessionEstablished, e))
    End Sub

    Public Sub OnLineSessionLocalSDPBodyChanged(ByVal sender As Object, ByVal e As VelroTo.SIP.SDPBodyEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.LocalSDPBodyChanged, e))
    End Sub

    Public Sub OnLineSessionRemoteSDPBodyChanged(ByVal sender As Object, ByVal e As VelroTo.SIP.SDPBodyEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.RemoteSDPBodyChanged, e))
    End Sub

    Public Sub OnLineLocalAudioEndPointChanged(ByVal sender As Object, ByVal e As EndPointChangedEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.LocalAudioEndpointChanged, e))
    End Sub

    Public Sub OnLineProviderStatusChanged(ByVal sender As Object, ByVal e As ProviderStatusChangedEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.ProviderStatus, e))
    End Sub
    Public Sub OnLinePhonecallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs)
        Dim vl As VirtualLine = DirectCast(sender, VirtualLine)
        SendAsyncCommand(New StoCLineCommand(vl.GUID, StoCLineCommand.MethodType.PhonecallPropertyChanged, e))
    End Sub
    ''' <summary>
    ''' Synchronous so the notice goes out before the caller continues.
    ''' </summary>
    Public Sub ServerDisconnect()
        SendCommand(New StoCEvents(StoCEvents.MethodType.ServerDisconnect, EventArgs.Empty))
    End Sub

    Public Sub CallRecordingAvailable(ByVal sender As Object, ByVal e As CallRecordingEventArgs)
        Dim device As VirtualDevice = DirectCast(sender, VirtualDevice)
        SendAsyncCommand(New StoCDeviceCommand(device.GUID, StoCDeviceCommand.MethodType.CallRecordingAvailable, e))
    End Sub

    ''' <summary>
    ''' Returns True only when the recording file exists under Globals.AudioFolder as
    ''' "{RecordingGuid}.pcm". The actual sending is queued on the thread pool.
    ''' </summary>
    Public Function GetAudio(ByVal command As CtoSDeviceCommand) As Boolean
        Dim e As CallRecordingEventArgs = CType(command.e, CallRecordingEventArgs)
        Dim audioFileName As String

        audioFileName = Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", e.RecordingGuid))

        If File.Exists(audioFileName) Then
            ThreadPool.QueueUserWorkItem(AddressOf SendCallRecordingAudio, command)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Streams one recording to the client as RecordedAudioPart commands. The file is re-checked
    ''' because it may be removed between GetAudio and this worker.
    ''' </summary>
    Private Sub SendCallRecordingAudio(ByVal cmd As Object)
        ' Per-instance lock, so one recording at a time is streamed to each client.
        Static _SyncSendCallrecordingAudio As New Object

        SyncLock _SyncSendCallrecordingAudio
            Dim counter As Integer

            Dim command As CtoSDeviceCommand = CType(cmd, CtoSDeviceCommand)
            Dim e As CallRecordingEventArgs = CType(command.e, CallRecordingEventArgs)
            Dim audioFileName As String

            audioFileName = Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", e.RecordingGuid))

            Try
                ' set the prioritiy back down. This seems to be needed. If you have no audio sources
                ' in a .Net process then high priority is inherited by the audio threads and cause terrible audio
                ' drops
                Diagnostics.Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.BelowNormal

                If File.Exists(audioFileName) Then
                    Log.General.WriteLine("GetAudio - Sending call recording audio {0}", audioFileName)

                    ' Chunks are read from a temporary copy, and the Finally below deletes that
                    ' copy even if sending fails.
                    Dim tempFile As String = My.Computer.FileSystem.GetTempFileName
                    File.Copy(audioFileName, tempFile, True)

                    Try
                        Using f As New FileStream(tempFile, FileMode.Open)

                            ' partWindow is the total number of parts. Example: a 250000-byte file
                            ' gives Ceiling(2.5) = 3.
                            Dim partWindow As Integer = CType(Math.Ceiling(CType(f.Length, Integer) / 100000.0), Integer)

                            ' Steps over the file in 100000-byte chunks. For 250000 bytes, i is 0,
                            ' 100000 and 200000, counter runs 1 to 3, and the last chunk holds
                            ' 50000 bytes.
                            For i As Integer = 0 To CType(f.Length - 1, Integer) Step 100000
                                counter += 1

                                Dim buf(99999) As Byte
                                Dim length As Integer

                                length = f.Read(buf, 0, buf.Length)

                                ' The buffer is trimmed to the bytes actually read so the last
                                ' part carries no padding.
                                Dim buf2(length - 1) As Byte
                                Array.Copy(buf, buf2, length)

                                ' Sent synchronously, bypassing the outgoing queue. Each part goes
                                ' out before the next is read.
                                SendCommand(New StoCDeviceCommand(command.ObjectGuid, StoCDeviceCommand.MethodType.RecordedAudioPart, New RecordedAudioPartEventArgs(e.RecordingGuid, counter, partWindow, buf2)))
                                ' A 50 ms pause between parts spaces out the recording traffic on
                                ' the shared socket.
                                Thread.Sleep(50)
                            Next
                        End Using
                    Finally
                        File.Delete(tempFile)
                    End Try

                    Log.General.WriteLine("GetAudio - Sent call recording audio {0}", audioFileName)
                Else
                    ' A missing file here is only logged. No RecordingNotAvailable is sent from
                    ' this path.
                    Log.General.WriteWarning("GetAudio - {0} not found for call recording", audioFileName)
                End If

            Catch f As Exception
                Log.General.WriteError(f.ToString)
            End Try
        End SyncLock
    End Sub

End Class
