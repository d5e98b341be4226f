Imports System.IO
Imports System.Threading
Imports VelroTo.Net
Imports PhoneBOX.Audio
Imports PhoneBOX.Audio.Providers
Imports VelroTo.Common
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting
Imports VelroTo.SIP

''' <summary>
''' Client side of a call provider. It serializes CtoS commands with BinaryFormatter and hands them
''' to a BinaryClient, and it turns the StoC commands that client receives into changes on its lines
''' and devices. Received commands are queued and run one at a time on a dedicated background
''' thread, while most outgoing commands are sent from thread-pool work items. Subclasses supply the
''' local devices through InitLocalDevices and RemoveLocalDevices, and the screening action through
''' ScreenCall.
''' </summary>
Public MustInherit Class CallProviderClient
    Inherits CallProvider

    ''' <summary>
    ''' Filled by _Client_Data on the connection's receive path and drained in arrival order by
    ''' ProcessIncomingCommandQueue; both sides touch it only while holding _SyncLockObject.
    ''' </summary>
    Private _IncomingCommandQueue As New Queue(Of StoCBaseCommand)
    ''' <summary>
    ''' Created with the instance but started only by Start; Thread.Start throws if it is called a
    ''' second time, so Start must run once per instance.
    ''' </summary>
    Private _IncomingCommandQueueThread As New Thread(AddressOf ProcessIncomingCommandQueue)
    ''' <summary>
    ''' Set once per queued command. An AutoResetEvent releases a single wait however many times it
    ''' is set, which is enough because the drain loop empties the whole queue on each wake.
    ''' </summary>
    Private _SignalMessageWaiting As New AutoResetEvent(False)
    Private _SyncLockObject As New Object
    ''' <summary>
    ''' Milliseconds that _Client_Data sleeps after queueing each command; with the value 0,
    ''' Thread.Sleep only gives up the rest of the current time slice.
    ''' </summary>
    Private _IncomingCommandQueueInterval As Integer = 0

    ''' <summary>
    ''' Server_Connected blocks on this for up to 10 seconds before raising Connected, unless
    ''' ParentConstructorCompleteFlag is already True.
    ''' </summary>
    Friend ParentConstructorComplete As New AutoResetEvent(False)
    Friend ParentConstructorCompleteFlag As Boolean

    Protected _Owner As Form
    Private WithEvents _Client As BinaryClient
    ''' <summary>
    ''' Read once from Globals.Devices in the constructor and fixed afterwards.
    ''' </summary>
    Protected ReadOnly _MaxDevices As Integer
    Protected _hasLocalDevices As Boolean = True
    Private _SoloGroup As String
    Private _DemoMode As Boolean

    ''' <summary>
    ''' KeepAlive resets this before each ping, and ProcessCommand sets it for every StoCEvents it
    ''' handles. Any event processed within the 5 second window therefore counts as an answer, not
    ''' only a KeepAliveResponse.
    ''' </summary>
    Private _DataReceived As New AutoResetEvent(False)

    ''' <summary>
    ''' Fires every 30 seconds; the Elapsed handler stops it while it pings and restarts it only
    ''' when the server answered.
    ''' </summary>
    Private WithEvents _KeepAlive As New System.Timers.Timer(30000)

    ''' <summary>
    ''' Connected, VersionMismatch, CancelConnection and the events raised from ProcessCommand run
    ''' on the queue thread. UserCancelAppStartup, RecordedAudioPart and RecordingNotAvailable run
    ''' on thread-pool threads. ConnectionError comes from whichever thread runs SendCommand or the
    ''' keep-alive check.
    ''' </summary>
    Public Event Connected As EventHandler
    Public Event Disconnected As EventHandler
    Public Event ConnectionError As EventHandler
    Public Event VersionMismatch As EventHandler
    Public Event RecordedAudioPart As EventHandler(Of RecordedAudioPartEventArgs)
    Public Event RecordingNotAvailable As EventHandler(Of CallRecordingEventArgs)
    Public Event CancelConnection(message As String)
    Public Event UserCancelAppStartup As EventHandler

    ''' <summary>
    ''' Called from OnConnected on a thread-pool thread once the server has accepted the connection;
    ''' InitLocalDevice is the helper that registers one such device with the server and with this
    ''' provider.
    ''' </summary>
    Public MustOverride Sub InitLocalDevices()
    ''' <summary>
    ''' Called from _Client_Disconnected right after the Disconnected event is raised.
    ''' </summary>
    Public MustOverride Sub RemoveLocalDevices()
    ''' <summary>
    ''' Called from OnLinePhoneCallPropertyChanged after a Screened change made by this client has
    ''' been queued for the server.
    ''' </summary>
    Public MustOverride Sub ScreenCall(ByVal line As VirtualLine)

    Private _Version As Version
    ''' <summary>
    ''' Only stores its arguments, and nothing is sent or started until Start; the version kept here
    ''' is compared with the server's in Server_Connected.
    ''' </summary>
    Public Sub New(ByVal owner As Form, ByVal client As BinaryClient, ByVal dialResult As DialResultDelegate, ByVal version As Version)
        MyBase.New(dialResult)
        _Owner = owner
        _Client = client
        _MaxDevices = Globals.Devices
        _Version = version
    End Sub

    ''' <summary>
    ''' Starts the keep-alive timer, then listening on the client, then the queue thread. Commands
    ''' that arrive before the thread starts wait in the queue and are picked up by its first drain,
    ''' which runs before its first wait.
    ''' </summary>
    Public Sub Start()
        _KeepAlive.Start()

        _Client.startListening(False)

        _IncomingCommandQueueThread.Name = String.Format("Incoming Command Queue")
        _IncomingCommandQueueThread.IsBackground = True
        _IncomingCommandQueueThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on the queue thread when the server's Connected event is processed. If the server
    ''' version differs from the one passed to the constructor, the method stops here: a Disconnect
    ''' command is queued and VersionMismatch is raised, and SoloGroup, DemoMode and the licence
    ''' stay untouched.
    ''' </summary>
    Private Sub Server_Connected(ByVal e As ConnectedEventArgs)

        If (_Version <> e.ServerVersion) Then
            Disconnect()
            RaiseEvent VersionMismatch(Me, EventArgs.Empty)
            Exit Sub
        End If

        _SoloGroup = e.SoloGroup
        _DemoMode = e.DemoMode
        _ProviderSpecificParameter = e.ProviderSpecificParameter

        ' Even though setting the license key raises an event to all
        ' registered forms, other voip extension forms will only
        ' check for their license keys if we wish them to start
        ' up again. We want them to start up again because if you
        ' was sip then switch to h323, we want the h323 forms to open
        Licensing.UpdateBuddyLicense(e.LicenseName, e.LicenseHd, e.LicenseLite, e.MaxLines)

        OnLicenseNameUpdated(e.LicenseName)

        ' This wait blocks the queue thread, so for up to 10 seconds no other received command is
        ' processed, and a keep-alive check running in that time may see no answer.
        If Not ParentConstructorCompleteFlag Then
            ParentConstructorComplete.WaitOne(10000)
        End If

        RaiseEvent Connected(Me, EventArgs.Empty)

        ' Device registration and the requests for lines, devices and the directory run on a pool
        ' thread, so the queue thread returns at once and can process the replies they trigger.
        ThreadPool.QueueUserWorkItem(AddressOf OnConnected)
    End Sub

    ''' <summary>
    ''' Handles the server's notice that no buddy licence is free; CancelConnection subscribers get
    ''' text such as "... (max allowed = 5)." built from MaxAllowedBuddies.
    ''' </summary>
    Private Sub AllBuddiesInUse(ByVal e As BuddyInfoEventArgs)
        Log.General.WriteError("Unable to connect to master, all buddies are in use")

        Dim message As String = String.Format("All licensed buddies are currently in use (max allowed = {0}).", e.MaxAllowedBuddies)
        RaiseEvent CancelConnection(message)
    End Sub

    ''' <summary>
    ''' Taken from the Connected event in Server_Connected and kept as the server delivered it;
    ''' Nothing until then.
    ''' </summary>
    Private _ProviderSpecificParameter As Object
    Public ReadOnly Property ProviderSpecificParameter() As Object
        Get
            Return _ProviderSpecificParameter
        End Get
    End Property

    ''' <summary>
    ''' The steps run in order: local devices are announced first, then lines and devices are
    ''' requested, then the call provider directory. An OperationCanceledException from any step
    ''' ends the sequence and raises UserCancelAppStartup; other exception types are not caught
    ''' here.
    ''' </summary>
    Private Sub OnConnected(ByVal state As Object)
        Try
            InitLocalDevices()

            RequestLinesAndDevices()

            RequestCallProviderDirectory()
        Catch ex As OperationCanceledException
            RaiseEvent UserCancelAppStartup(Me, EventArgs.Empty)
        End Try
    End Sub

    Public Overrides ReadOnly Property DemoMode As Boolean
        Get
            Return _DemoMode
        End Get
    End Property

    Public Overrides ReadOnly Property SoloGroup() As String
        Get
            Return _SoloGroup
        End Get
    End Property

    Public Overrides Sub SetAcceptCalls(e As AcceptCallsChangedEventArgs)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.AcceptCalls, e))
    End Sub

    ''' <summary>
    ''' Marks the device as local, points its dial results and its provider at this instance, and
    ''' announces it to the server with AddDevice. Its events are wired to this provider's own
    ''' methods, so for a local device each call decides whether to handle the action locally or
    ''' send it to the server.
    ''' </summary>
    Protected Sub InitLocalDevice(ByVal virtualDevice As VirtualDevice, ByVal showOnMaster As Boolean)
        virtualDevice.LocalDevice = True
        virtualDevice.DialResultHandler = DialResult
        virtualDevice.CallProvider = Me

        ' The AddDevice send runs later on a pool thread, so the device can already be in _Devices
        ' and raising events before the server has seen it.
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.AddDevice, New DeviceEventArgs(virtualDevice, Nothing, showOnMaster)))
        AddHandler virtualDevice.DialLine, AddressOf DialLine
        AddHandler virtualDevice.UnHold, AddressOf UnHold
        AddHandler virtualDevice.Answer, AddressOf Answer
        AddHandler virtualDevice.AnswerNext, AddressOf AnswerNext
        AddHandler virtualDevice.TransferFromDevice, AddressOf TransferDevice
        AddHandler virtualDevice.TransferFromLine, AddressOf TransferLine
        AddHandler virtualDevice.DropCall, AddressOf DropCall
        AddHandler virtualDevice.LockCall, AddressOf LockCall
        AddHandler virtualDevice.ReinviteCall, AddressOf ReinviteCall
        AddHandler virtualDevice.FaderStateChanged, AddressOf ClientDevice_FaderStateChanged
        'Set conference mode on device when client's state changed
        AddHandler virtualDevice.ConferenceModeChanged, AddressOf OnConferenceModeChanged

        ' Always passes visible True, unlike AddServerDevice. OnDeviceAdded adds to _Devices
        ' without checking for duplicates, so adding the same device GUID twice makes the Add
        ' fail.
        OnDeviceAdded(New DeviceEventArgs(virtualDevice, Nothing, True))

        Dim dev As VirtualDevice

        ' Runs after each local device is added and covers every registered device, the new one
        ' included, so each IsVSet device is marked unavailable.
        For Each dev In _Devices.Values
            If dev.IsVSet Then
                dev.VisualDevice.SetAvailabilty(False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registers a device owned by the server. Only visible devices reach _Devices through
    ''' OnDeviceAdded. A hidden device still gets its event handlers, but ProcessDeviceCommand will
    ''' not find it and logs "not found" for its commands.
    ''' </summary>
    Public Sub AddServerDevice(ByVal e As DeviceEventArgs)
        e.VirtualDevice.LocalDevice = e.Visible
        e.VirtualDevice.LocalHardwareDevice = False
        e.VirtualDevice.DialResultHandler = DialResult
        e.VirtualDevice.CallProvider = Me

        ' In the XScreen buddy flavour, server devices use the same handlers as local devices.
        ' Otherwise dial, unhold, answer, answer-next, both transfers and reinvite go through the
        ' SendServerDevice methods, which send ServerDevice command types instead. Drop, lock and
        ' conference mode use the same handler in both branches.
        If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour And Globals.IsBuddy = True Then
            AddHandler e.VirtualDevice.DialLine, AddressOf DialLine
            AddHandler e.VirtualDevice.UnHold, AddressOf UnHold
            AddHandler e.VirtualDevice.Answer, AddressOf Answer
            AddHandler e.VirtualDevice.AnswerNext, AddressOf AnswerNext
            AddHandler e.VirtualDevice.TransferFromDevice, AddressOf TransferDevice
            AddHandler e.VirtualDevice.TransferFromLine, AddressOf TransferLine
            AddHandler e.VirtualDevice.DropCall, AddressOf DropCall
            AddHandler e.VirtualDevice.LockCall, AddressOf LockCall
            AddHandler e.VirtualDevice.ReinviteCall, AddressOf ReinviteCall
            AddHandler e.VirtualDevice.ConferenceModeChanged, AddressOf OnConferenceModeChanged
        Else
            AddHandler e.VirtualDevice.DialLine, AddressOf SendServerDeviceLineDial
            AddHandler e.VirtualDevice.UnHold, AddressOf SendServerDeviceUnhold
            AddHandler e.VirtualDevice.Answer, AddressOf SendServerDeviceAnswer
            AddHandler e.VirtualDevice.AnswerNext, AddressOf SendServerDeviceAnswerNext
            AddHandler e.VirtualDevice.TransferFromDevice, AddressOf SendServerDeviceTransferFromDevice
            AddHandler e.VirtualDevice.TransferFromLine, AddressOf SendServerDeviceTransferFromLine
            AddHandler e.VirtualDevice.DropCall, AddressOf DropCall
            AddHandler e.VirtualDevice.LockCall, AddressOf LockCall
            AddHandler e.VirtualDevice.ReinviteCall, AddressOf SendServerDeviceReinviteCall
            AddHandler e.VirtualDevice.ConferenceModeChanged, AddressOf OnConferenceModeChanged
        End If

        If e.Visible Then
            OnDeviceAdded(e)
        End If
    End Sub

    ''' <summary>
    ''' The sender is either a VirtualDevice or a boxed Guid; any other type makes the Guid
    ''' conversion throw. Events with Forward False are not sent, and changes from the server are
    ''' applied in ProcessDeviceCommand through SetConferenceModeWithoutForwarding.
    ''' </summary>
    Public Sub OnConferenceModeChanged(ByVal sender As Object, ByVal e As ConferenceModeEventArgs)
        ' only send the command forward due to proper forwarding
        If e.Forward Then
            If TypeOf (sender) Is VirtualDevice Then
                SendAsyncCommand(New CtoSDeviceCommand(CType(sender, VirtualDevice).GUID, CtoSDeviceCommand.MethodType.ConferenceModeChanged, e))
            Else
                SendAsyncCommand(New CtoSDeviceCommand(CType(sender, Guid), CtoSDeviceCommand.MethodType.ConferenceModeChanged, e))
            End If
        End If
    End Sub
    ''' <summary>
    ''' The sender must be a VirtualDevice; the new fader state goes to the server under that
    ''' device's GUID.
    ''' </summary>
    Private Sub ClientDevice_FaderStateChanged(ByVal sender As Object, ByVal e As FaderStateChangedEventArgs)
        Dim device As VirtualDevice = CType(sender, VirtualDevice)
        SendAsyncCommand(New CtoSDeviceCommand(device.GUID, CtoSDeviceCommand.MethodType.FaderStateChanged, e))
    End Sub

    ''' <summary>
    ''' When GetFreeDialLine returns Nothing, the number is not dialled and nothing is reported.
    ''' </summary>
    Private Sub SendServerDeviceDial(ByVal deviceGuid As Guid, ByVal number As String, ByVal dialResult As DialResultDelegate, ByVal codecDefinition As CodecDefinition)
        Dim line As VirtualLine = GetFreeDialLine()

        If line IsNot Nothing Then
            SendServerDeviceLineDial(deviceGuid, line.GUID, number, dialResult, codecDefinition)
        End If
    End Sub

    ''' <summary>
    ''' Sends no audio endpoints, unlike Dial, which passes on the local and mapped endpoints it is
    ''' given.
    ''' </summary>
    Private Sub SendServerDeviceLineDial(ByVal deviceGuid As Guid, ByVal lineGuid As Guid, ByVal number As String, ByVal dialResult As DialResultDelegate, ByVal codecDefinition As CodecDefinition)
        SendAsyncCommand(New CtoSDeviceCommand(deviceGuid, CtoSDeviceCommand.MethodType.ServerDeviceDial, New LineDialEventArgs(lineGuid, number, Nothing, Nothing, codecDefinition)))
    End Sub

    Private Sub SendServerDeviceUnhold(ByVal deviceGuid As Guid, ByVal lineGuid As Guid)
        SendAsyncCommand(New CtoSDeviceCommand(deviceGuid, CtoSDeviceCommand.MethodType.ServerDeviceUnhold, New LineDeviceAudioEventArgs(lineGuid, Nothing, Nothing)))
    End Sub

    Private Sub SendServerDeviceAnswer(ByVal deviceGuid As Guid, ByVal lineGuid As Guid)
        SendAsyncCommand(New CtoSDeviceCommand(deviceGuid, CtoSDeviceCommand.MethodType.ServerDeviceAnswer, New LineDeviceAudioEventArgs(lineGuid, Nothing, Nothing)))
    End Sub

    Private Sub SendServerDeviceAnswerNext(ByVal deviceGuid As Guid)
        SendAsyncCommand(New CtoSDeviceCommand(deviceGuid, CtoSDeviceCommand.MethodType.ServerDeviceAnswerNext, EventArgs.Empty))
    End Sub

    ''' <summary>
    ''' Handles a transfer request whose argument is a call GUID. If the device holding the call
    ''' executes commands locally, that device parks the call itself and the destination is asked to
    ''' unhold the line. Otherwise the server is asked to transfer from the line. An unknown call
    ''' sends nothing.
    ''' </summary>
    Private Sub SendServerDeviceTransferFromDevice(ByVal destinationDeviceGuid As Guid, ByVal callGuid As Guid)
        Dim line As VirtualLine = FindLine(callGuid)

        If line IsNot Nothing Then
            Dim sourceDevice As VirtualDevice = FindDevice(line.PhonecallSession)

            If sourceDevice IsNot Nothing AndAlso sourceDevice.LocalCommands Then
                sourceDevice.LocalPark()
                SendServerDeviceUnhold(destinationDeviceGuid, line.GUID)
            Else
                SendServerDeviceTransferFromLine(destinationDeviceGuid, line.GUID)
            End If
        End If
    End Sub

    Private Sub SendServerDeviceTransferFromLine(ByVal destinationDeviceGuid As Guid, ByVal lineGuid As Guid)
        SendAsyncCommand(New CtoSDeviceCommand(destinationDeviceGuid, CtoSDeviceCommand.MethodType.ServerDeviceTransferFromLine, New LineDeviceAudioEventArgs(lineGuid, Nothing, Nothing)))
    End Sub

    ''' <summary>
    ''' The sender must be a VirtualDevice; the audio arguments are forwarded unchanged.
    ''' </summary>
    Private Sub SendServerDeviceReinviteCall(ByVal sender As Object, ByVal e As CallAudioEventArgs)
        Dim device As VirtualDevice = CType(sender, VirtualDevice)
        SendAsyncCommand(New CtoSDeviceCommand(device.GUID, CtoSDeviceCommand.MethodType.ServerDeviceReinviteCall, e))
    End Sub

    ''' <summary>
    ''' The device is in _Devices before the base implementation runs.
    ''' </summary>
    Public Overrides Sub OnDeviceAdded(ByVal e As DeviceEventArgs)
        _Devices.Add(e.VirtualDevice.GUID, e.VirtualDevice)
        MyBase.OnDeviceAdded(e)
    End Sub

    ''' <summary>
    ''' A duplicate line GUID returns before any handler is attached, so a line added twice never
    ''' has its handlers subscribed twice and the base is not told again.
    ''' </summary>
    Public Overrides Sub OnLineAdded(ByVal e As LineEventArgs)
        Log.General.WriteLine("OnLineAdded " + e.VirtualLine.GUID.ToString)
        If _Lines.ContainsKey(e.VirtualLine.GUID) Then
            Exit Sub
        End If

        _Lines.Add(e.VirtualLine.GUID, e.VirtualLine)

        ' Assigning the property to itself runs its setter once more with the current value, now
        ' that the line is registered.
        e.VirtualLine.AcceptCalls = e.VirtualLine.AcceptCalls

        ' Local address is determined by the way you are connected
        ' so we set it here and send it to the media stack accordingly
        e.VirtualLine.LocalAddress = Globals.LocalIp

        'Subscribe to line changes
        AddHandler e.VirtualLine.PhoneCallPropertyChanged, AddressOf OnLinePhoneCallPropertyChanged
        AddHandler e.VirtualLine.SetDialingCli, AddressOf OnLineSetDialingCli
        MyBase.OnLineAdded(e)
    End Sub

    ''' <summary>
    ''' The base runs first. Handlers are then detached from every line still in _Lines, which has
    ''' to happen before Clear because afterwards the lines can no longer be reached from here.
    ''' </summary>
    Public Overrides Sub OnLinesCleared()
        MyBase.OnLinesCleared()

        'Unsubscribe to line changes
        For Each line As VirtualLine In _Lines.Values
            RemoveHandler line.PhoneCallPropertyChanged, AddressOf OnLinePhoneCallPropertyChanged
            RemoveHandler line.SetDialingCli, AddressOf OnLineSetDialingCli
        Next
        _Lines.Clear()
    End Sub

    ''' <summary>
    ''' The sender must be a VirtualDevice. The session is added only when both the device and the
    ''' line are registered; otherwise the event is dropped without logging.
    ''' </summary>
    Public Sub OnDeviceSessionAdded(ByVal sender As Object, ByVal e As SessionAddedEventArgs)
        Dim device As VirtualDevice = Nothing
        Dim line As VirtualLine = Nothing

        If _Devices.TryGetValue(CType(sender, VirtualDevice).GUID, device) = True Then
            If _Lines.TryGetValue(e.VirtualLineGuid, line) Then
                device.AddSession(line, e.SetEstablished, e.localAudioEndpoint)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards only changes flagged NotifyServer and made by this client, identified by
    ''' Globals.ClientGuid. ProcessLineCommand sets NotifyServer to False on changes from the
    ''' server, so those are not sent back. A Screened change also triggers ScreenCall after the
    ''' send has been queued.
    ''' </summary>
    Private Sub OnLinePhoneCallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs)
        If e.NotifyServer AndAlso e.SendingGuid = Globals.ClientGuid Then
            Dim line As VirtualLine = CType(sender, VirtualLine)
            SendAsyncCommand(New CtoSLineCommand(line.GUID, CtoSLineCommand.MethodType.PhoneCallPropertyChanged, e))
            Select Case e.PropertyName
                Case CallLogEventArgs.PropertyType.Screened
                    ScreenCall(line)
            End Select
        End If
    End Sub

    Private Sub OnLineSetDialingCli(ByVal sender As Object, ByVal e As SetDialingCliEventArgs)
        Dim line As VirtualLine = CType(sender, VirtualLine)
        SendAsyncCommand(New CtoSLineCommand(line.GUID, CtoSLineCommand.MethodType.SetDialCli, e))
    End Sub

    ''' <summary>
    ''' Applies a property change from the server by reflection. The enum name of PropertyName
    ''' selects the public instance property of the same name on the line's phone call; for example,
    ''' PropertyType.Screened sets a property called Screened. No match leaves the call unchanged,
    ''' while a missing session or a value of the wrong type throws and is only logged.
    ''' </summary>
    Public Sub OnServerLinePhoneCallPropertyChanged(ByVal line As VirtualLine, ByVal e As CallLogEventArgs)
        Try
            Dim pi() As System.Reflection.PropertyInfo = line.PhonecallSession.Phonecall.GetType().GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)

            For Each propInfo As System.Reflection.PropertyInfo In pi
                If propInfo.Name = e.PropertyName.ToString Then
                    propInfo.SetValue(line.PhonecallSession.Phonecall, e.PropertyValue, Nothing)
                    ' Raised with the same arguments, whose NotifyServer is False when they come
                    ' from ProcessLineCommand.
                    line.PhonecallSession.Phonecall.OnPropertyChanged(e)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Log.General.WriteError("OnServerLinePhoneCallPropertyChanged - {0}", ex.ToString())
        End Try

    End Sub

    Public Sub Server_AcceptCallsChanged(ByVal e As AcceptCallsChangedEventArgs)
        OnAcceptCallsChanged(e)
    End Sub

    Public Sub Server_ChatReceived(ByVal e As ChatEventArgs)
        OnChatReceived(e)
    End Sub

    ''' <summary>
    ''' Registers the line, then assigns State to itself so that its setter runs again with the
    ''' received state now that the line's handlers are attached.
    ''' </summary>
    Public Sub Server_LineAdded(ByVal e As LineEventArgs)
        OnLineAdded(e)
        e.VirtualLine.State = e.VirtualLine.State
    End Sub

    Public Sub Server_LinesCleared(ByVal e As EventArgs)
        OnLinesCleared()
    End Sub

    Public Sub Server_CallLogEntry(ByVal e As CallLogEventArgs)
        OnCallLogEntry(e)
    End Sub

    Public Sub Server_DirectoryEntry(ByVal e As DirectoryEntryEventArgs)
        OnDirectoryEntry(e)
    End Sub

    ''' <summary>
    ''' The base hook runs before the request is queued. The catch sees only synchronous failures,
    ''' such as a Nothing client in SendAsyncCommand; send errors happen later on the pool thread
    ''' and are handled in SendCommand.
    ''' </summary>
    Public Sub RequestLinesAndDevices()
        Try
            OnBuddyRequestingLinesAndDevices()
            SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.RequestLinesAndDevices, EventArgs.Empty))
        Catch ex As Exception
            Log.General.WriteError("RequestLinesAndDevices - {0}", ex.ToString)
        End Try
    End Sub

    Public Sub RequestCallProviderDirectory()
        Try
            Log.General.WriteLine("Requesting call provider directory")
            SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.RequestCallProviderDirectory, EventArgs.Empty))
        Catch ex As Exception
            Log.General.WriteError("RequestCallProviderDirectory - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A device with LocalCommands answers the line itself; for any other device, the answer goes
    ''' to the server together with the audio endpoints. Both lookups by GUID assume that the device
    ''' and the line are registered.
    ''' </summary>
    Public Overrides Sub Answer(ByVal line As Guid, ByVal device As Guid, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)

        Dim virtualDevice As VirtualDevice = Devices(device)

        If virtualDevice.LocalCommands Then
            Dim virtualLine As VirtualLine = _Lines(line)
            virtualDevice.AnswerAsync(virtualLine)
        Else
            SendAsyncCommand(New CtoSDeviceCommand(device, CtoSDeviceCommand.MethodType.Answer, New LineDeviceAudioEventArgs(line, localAudioEndpoint, mappedAudioEndpoint)))
        End If
    End Sub

    ''' <summary>
    ''' Always goes to the server, whatever the device's LocalCommands; the only exceptions here
    ''' come from queueing the command.
    ''' </summary>
    Public Overrides Sub Dial(ByVal deviceGUID As Guid, ByVal lineGUID As Guid, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint, ByVal DialResult As DialResultDelegate, ByVal codec As CodecDefinition)
        Try
            SendAsyncCommand(New CtoSDeviceCommand(deviceGUID, CtoSDeviceCommand.MethodType.Dial, New LineDialEventArgs(lineGUID, number, localAudioEndpoint, mappedAudioEndpoint, codec)))
        Catch ex As Exception
            Log.General.WriteError("Dial - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' An unknown line GUID makes the _Lines lookup throw, and the exception is logged. A call held
    ''' by a device with LocalCommands is parked on that device; otherwise the server is asked to
    ''' hold the line.
    ''' </summary>
    Public Overrides Sub HoldLine(ByVal lineGuid As Guid)
        Try
            Dim line As VirtualLine = _Lines(lineGuid)
            Dim device As VirtualDevice = FindDevice(line.PhonecallSession)

            If device IsNot Nothing AndAlso device.LocalCommands Then
                device.LocalPark()
            Else
                SendAsyncCommand(New CtoSLineCommand(lineGuid, CtoSLineCommand.MethodType.Hold, EventArgs.Empty))
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    Public Overrides Sub UnHold(ByVal line As Guid, ByVal device As Guid, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)
        SendAsyncCommand(New CtoSDeviceCommand(device, CtoSDeviceCommand.MethodType.Unhold, New LineDeviceAudioEventArgs(line, localAudioEndpoint, mappedAudioEndpoint)))
    End Sub

    ''' <summary>
    ''' Sends Drop only when the call's line is found, a device holds its session, and that device's
    ''' visual device is controllable. In every other case the call is left as it is, with no
    ''' message.
    ''' </summary>
    Public Overrides Sub DropCall(ByVal phoneCallSession As Guid)
        Dim line As VirtualLine = FindLine(phoneCallSession)
        If line Is Nothing Then
            Exit Sub
        End If
        Dim device As VirtualDevice = FindDevice(line.PhonecallSession)

        If device IsNot Nothing Then
            If device.VisualDevice.IsControllable = True Then
                SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.Drop, New GuidCommandEventArgs(phoneCallSession)))
            End If
        End If
    End Sub

    Public Overrides Sub LockCall(ByVal phonecallSessionGuid As Guid)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.Lock, New GuidCommandEventArgs(phonecallSessionGuid)))
    End Sub

    ''' <summary>
    ''' The GUID sent is the line's or the device's, depending on the sender, and it stays
    ''' Guid.Empty for any other sender type. The command is always a CtoSLineCommand, even when it
    ''' carries a device GUID.
    ''' </summary>
    Public Sub ReinviteCall(ByVal sender As Object, ByVal e As CallAudioEventArgs)

        Dim senderGuid As Guid
        If TypeOf sender Is VirtualLine Then
            Dim line As VirtualLine = CType(sender, VirtualLine)
            senderGuid = line.GUID
        ElseIf TypeOf sender Is VirtualDevice Then
            Dim device As VirtualDevice = CType(sender, VirtualDevice)
            senderGuid = device.GUID
        End If
        SendAsyncCommand(New CtoSLineCommand(senderGuid, CtoSLineCommand.MethodType.Reinvite, e))
    End Sub

    Public Overrides Sub Chat(ByVal guid As System.Guid, ByVal sender As String, ByVal name As String, ByVal text As String)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.Chat, New ChatEventArgs(guid, sender, name, text)))
    End Sub

    ''' <summary>
    ''' Unlike the other commands, this one is sent synchronously on the caller's thread, so the
    ''' caller waits for serialization and the socket write; send errors are still logged in
    ''' SendCommand rather than thrown.
    ''' </summary>
    Public Overrides Sub CallLogEntryChanged(ByVal callGuid As Guid, ByVal SendingBuddyGuid As Guid, ByVal propertyName As CallLogEventArgs.PropertyType, ByVal propertyValue As String)
        SendCommand(New CtoSEvents(CtoSEvents.MethodType.CallLogEntryChanged, New CallLogEventArgs(callGuid, SendingBuddyGuid, propertyName, propertyValue)))
    End Sub

    Public Overrides Sub Transfer(ByVal sourceLineGuid As Guid, ByVal destinationDeviceGuid As Guid, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)
        SendAsyncCommand(New CtoSDeviceCommand(destinationDeviceGuid, CtoSDeviceCommand.MethodType.TransferFromLine, New LineDeviceAudioEventArgs(sourceLineGuid, localAudioEndpoint, mappedAudioEndpoint)))
    End Sub

    ''' <summary>
    ''' Only queues the Disconnect command; the connection itself is not closed here.
    ''' </summary>
    Public Overridable Sub Disconnect()
        Try
            SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.Disconnect, EventArgs.Empty))
        Catch ex As Exception
            Log.General.WriteWarning("Disconnect - {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stops and disposes only the keep-alive timer; the queue thread is a background thread, so it
    ''' does not keep the process alive.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            _KeepAlive.Stop()
            _KeepAlive.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Sub DirectoryEntryChanged(ByVal e As DirectoryEntryEventArgs)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.DirectoryEntryChanged, e))
    End Sub

    Public Overrides Sub MakeDemoCall(ByVal number As String)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.MakeDemoCall, New MakeDemoCallsEventArgs(number)))
    End Sub

#Region "Client specific code"

    ''' <summary>
    ''' Takes Object so that it matches WaitCallback and SendAsyncCommand can queue it directly. A
    ''' Nothing command throws, and every other failure is logged instead of thrown. Only an
    ''' IOException wrapping a SocketException raises ConnectionError.
    ''' </summary>
    Public Sub SendCommand(ByVal command As Object)

        If command Is Nothing Then
            Throw New ArgumentNullException("command")
        End If

        Try
            ' A Static local in an instance method exists once per instance, so sends from this
            ' instance's pool threads are written one whole command at a time.
            Static SyncLockObject As New Object
            SyncLock SyncLockObject
                ' The whole command graph is serialized into memory first, so sendData receives
                ' one complete byte array per command.
                Using stream As New MemoryStream()
                    Dim formatter As New BinaryFormatter()
                    formatter.Serialize(stream, command)
                    RemotingServer.clientLog.WriteVerbose("{0} - Send    :'{1}' ({2} bytes)", Me.ToString, command, stream.Length)

                    _Client.sendData(stream.ToArray())
                End Using
            End SyncLock
        Catch ex As IOException
            RemotingServer.clientLog.WriteError("{0} - SendCommand - {1} - {2}", ToString, command, ex.Message)
            If ex.InnerException IsNot Nothing Then
                Dim sockEx As Net.Sockets.SocketException = TryCast(ex.InnerException, Net.Sockets.SocketException)
                If sockEx IsNot Nothing Then
                    Log.General.WriteLine("Signaling connection error")
                    OnConnectionError()
                End If
            End If
        Catch ex As Exception
            RemotingServer.clientLog.WriteError("{0} - SendCommand - {1} - {2}", ToString, command, ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' The checks run on the caller's thread and throw there, while the send itself runs on a pool
    ''' thread. Work items can run in any order, so two commands queued one after the other are not
    ''' guaranteed to reach the server in that order.
    ''' </summary>
    Public Sub SendAsyncCommand(ByVal command As CtoSBaseCommand)

        If (command Is Nothing) Then
            Throw New ArgumentNullException("command")
        End If

        If _Client Is Nothing Then
            Throw New ApplicationException("Client is null")
        End If

        ThreadPool.QueueUserWorkItem(AddressOf SendCommand, command)
    End Sub

    ''' <summary>
    ''' Exceptions thrown by ConnectionError handlers are logged and not passed on to SendCommand or
    ''' the timer.
    ''' </summary>
    Private Sub OnConnectionError()
        Try
            RaiseEvent ConnectionError(Me, EventArgs.Empty)
        Catch ex As Exception
            RemotingServer.clientLog.WriteError("{0} - {1}", ToString(), ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The timer is stopped first so that a check taking up to about ten seconds cannot overlap the
    ''' next tick. One missed answer triggers a second ping, and two in a row raise ConnectionError
    ''' and leave the timer stopped. For example, if the first ping gets no answer after 5 s but the
    ''' retry is answered within 5 s, the timer restarts for another 30 s.
    ''' </summary>
    Private Sub _KeepAlive_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _KeepAlive.Elapsed
        _KeepAlive.Stop()
        Try
            If KeepAlive() = False Then
                RemotingServer.clientLog.WriteWarning(String.Format("{0} - No response to keep alive - resending", Me.ToString()))
                If KeepAlive() = False Then
                    RemotingServer.clientLog.WriteWarning(String.Format("{0} - No response to keep alive", Me.ToString()))
                    OnConnectionError()
                Else
                    _KeepAlive.Start()
                End If
            Else
                _KeepAlive.Start()
            End If
        Catch ex As Net.Sockets.SocketException
            RemotingServer.clientLog.WriteWarning(String.Format("{0} - Failed to send keep alive - {1}", Me.ToString(), ex.Message))
            OnConnectionError()
        Catch ex As Exception
            RemotingServer.clientLog.WriteWarning(String.Format("{0} - Failed to send keep alive - {1}", Me.ToString(), ex.ToString()))
            Log.General.WriteError(ex.ToString)
            OnConnectionError()
        End Try
    End Sub

    ''' <summary>
    ''' Sends synchronously, then waits up to 5 seconds for _DataReceived. The answer is only seen
    ''' once the queue thread processes it, so a queue thread that stays busy longer, such as in the
    ''' 10 second wait of Server_Connected, reads as a missing answer.
    ''' </summary>
    Private Function KeepAlive() As Boolean
        _DataReceived.Reset()
        SendCommand(New CtoSEvents(CtoSEvents.MethodType.KeepAlive, EventArgs.Empty))
        If _DataReceived.WaitOne(5000, False) = True Then
            Return True 'Client is still alive
        Else
            Return False 'Client is dead
        End If
    End Function

#Region "Command processing"

    ''' <summary>
    ''' Runs for the life of the thread. The lock covers only the empty check and the Dequeue, so
    ''' each command's handler runs without the lock and _Client_Data can keep queueing meanwhile.
    ''' An exception from a handler ends the current drain, and the rest of the queue waits for the
    ''' next signal or the 10 second timeout.
    ''' </summary>
    Private Sub ProcessIncomingCommandQueue()
        Dim gotNewMessage As Boolean
        Try
            While True
                Try
                    While True
                        Dim message As StoCBaseCommand = Nothing

                        SyncLock _SyncLockObject
                            If _IncomingCommandQueue.Count = 0 Then
                                Exit While
                            Else
                                ' gotNewMessage holds the result of the last wait, so False here
                                ' means commands were found after a timeout or on the first pass
                                ' rather than after a signal; the warning is logged once per such
                                ' wake.
                                If gotNewMessage = False Then
                                    gotNewMessage = True
                                    Log.General.WriteWarning("ProcessIncomingCommandQueue {0} - message(s) waiting but not signaled")
                                End If
                                message = _IncomingCommandQueue.Dequeue()
                            End If
                        End SyncLock

                        If message Is Nothing Then
                            Log.General.WriteWarning("ProcessIncomingCommandQueue {0} - incoming message is nothing", message)
                        Else
                            Log.General.WriteLine(String.Format("Processing queued command {0} - current queue count {1}", message, _IncomingCommandQueue.Count))
                            ' Device and line commands go to their own handlers. Every other
                            ' command is passed to ProcessCommand, which takes a StoCEvents, so a
                            ' command of any other type fails that conversion and ends up in the
                            ' catch below.
                            If TypeOf message Is StoCDeviceCommand Then
                                ProcessDeviceCommand(message)

                            ElseIf TypeOf message Is StoCLineCommand Then
                                ProcessLineCommand(message)

                            Else
                                If TypeOf message Is StoCEvents Then
                                    Dim evnt As StoCEvents = message

                                    If evnt.Type = StoCEvents.MethodType.DeviceAdded Then
                                        Console.WriteLine("")
                                    End If
                                End If
                                ProcessCommand(message)


                            End If
                            Log.General.WriteVerbose(String.Format("Finished processing queued command {0}", message))
                        End If
                    End While
                Catch ex As Exception
                    Log.General.WriteError(ex.ToString)
                End Try

                ' A timeout still leads into another drain, so commands queued without a signal
                ' are processed within about 10 seconds.
                gotNewMessage = _SignalMessageWaiting.WaitOne(10000, False)
                Log.General.WriteLine("{0} - Signal received", Me.ToString)
            End While
        Catch ex As Exception
            'The thread usually dies here every time we end a call at 12:00 AM
            Log.General.WriteError(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the BinaryClient's receive path, which only deserializes and queues; handling is
    ''' left to the queue thread. The bytes are deserialized with CommandSerializationBinder, and
    ''' only StoCBaseCommand objects are queued, while other types are logged and dropped.
    ''' </summary>
    Private Sub _Client_Data(ByVal client As BinaryClient, ByVal bytes() As Byte) Handles _Client.Data
        Try
            Dim data As Object
            Using stream As New MemoryStream(bytes)
                Dim formatter As New BinaryFormatter() With {.Binder = New CommandSerializationBinder()}
                data = formatter.Deserialize(stream, Nothing)
            End Using

            Dim command As StoCBaseCommand = TryCast(data, StoCBaseCommand)

            If command IsNot Nothing Then
                RemotingServer.clientLog.WriteLine(String.Format("Queueing received command {0} ({1} bytes)", command, bytes.Length))

                SyncLock _SyncLockObject
                    _IncomingCommandQueue.Enqueue(command)
                End SyncLock
                ' Set after the lock is released. If the queue thread is still draining, it may
                ' already take this command, and its next wait then returns at once to an empty
                ' queue.
                _SignalMessageWaiting.Set()
                System.Threading.Thread.Sleep(_IncomingCommandQueueInterval)
            Else
                RemotingServer.clientLog.WriteWarning(String.Format("{0} - Received data type not known - {1}", Me.ToString, data.ToString()))

            End If

        Catch ex As Exception
            RemotingServer.clientLog.WriteError("{0} - {1}", Me.ToString(), ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Subscribers hear of the disconnect before the local devices are removed.
    ''' </summary>
    Private Sub _Client_Disconnected(ByVal client As BinaryClient) Handles _Client.Disconnected
        RaiseEvent Disconnected(Me, EventArgs.Empty)
        RemoveLocalDevices()
    End Sub

    ''' <summary>
    ''' _DataReceived is set before the dispatch for every event type, unknown ones included, which
    ''' is what lets KeepAlive treat any processed event as an answer.
    ''' </summary>
    Public Sub ProcessCommand(ByVal command As StoCEvents)
        _DataReceived.Set()
        Select Case command.Type

            Case StoCEvents.MethodType.Connected
                ' Runs synchronously on the queue thread, including its wait for
                ' ParentConstructorComplete.
                Server_Connected(command.e)

            Case StoCEvents.MethodType.KeepAlive
                ' This is a ping started by the server; the reply is queued like any other send.
                SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.KeepAliveResponse, EventArgs.Empty))

            Case StoCEvents.MethodType.KeepAliveResponse
                'NOP only reason for this is to signal main client thread

            Case StoCEvents.MethodType.AcceptCallsChanged
                Server_AcceptCallsChanged(command.e)

            Case StoCEvents.MethodType.CallLogEntry
                Server_CallLogEntry(command.e)

            Case StoCEvents.MethodType.ChatReceived
                Server_ChatReceived(command.e)

            Case StoCEvents.MethodType.DirectoryEntry
                Server_DirectoryEntry(command.e)

            Case StoCEvents.MethodType.LineAdded
                Server_LineAdded(command.e)

            Case StoCEvents.MethodType.LinesCleared
                Server_LinesCleared(command.e)

            Case StoCEvents.MethodType.DeviceAdded
                AddServerDevice(command.e)

            Case StoCEvents.MethodType.ServerDisconnect
                OnServerForcedDisconnect()

            Case StoCEvents.MethodType.AllBuddiesInUse
                AllBuddiesInUse(command.e)

            ' The count passed is the number of lines in _Lines at this moment, that is, every
            ' line registered so far.
            Case StoCEvents.MethodType.AllLinesSent
                ' a bit hacky, but FilteredLine isnt available here
                OnLinesAdded(_Lines.Count)

            Case StoCEvents.MethodType.SendLinesAndDevicesComplete
                OnBuddyLinesAndDevicesComplete()

            Case StoCEvents.MethodType.CallProviderDirectory
                SetUpCallProviderDirectory(command.e)

            Case Else
                Log.General.WriteError("{0} - ProcessCommand - unknown command type - {1}", ToString(), command.Type)

        End Select

    End Sub

    ''' <summary>
    ''' Commands for a GUID missing from _Devices are logged and dropped; this includes hidden
    ''' server devices, which AddServerDevice never registers.
    ''' </summary>
    Private Sub ProcessDeviceCommand(ByVal command As StoCDeviceCommand)
        Dim device As VirtualDevice = Nothing

        If _Devices.TryGetValue(command.ObjectGuid, device) Then
            Select Case command.Type

                Case StoCDeviceCommand.MethodType.DeviceConnectionStateChanged
                    Dim e As DeviceConnectionStateChangedEventArgs = command.e
                    device.IsConnected(e.IsConnected)

                Case StoCDeviceCommand.MethodType.SessionAdded
                    Dim e As SessionAddedEventArgs = command.e
                    ' An unknown line GUID makes this lookup throw, which ends the current drain
                    ' in ProcessIncomingCommandQueue.
                    device.AddSession(_Lines(e.VirtualLineGuid), e.SetEstablished, e.localAudioEndpoint)

                Case StoCDeviceCommand.MethodType.SessionRemoved
                    Dim e As PhonecallSessionGuidEventArgs = command.e
                    device.RemoveSession(e.SessionGuid)

                Case StoCDeviceCommand.MethodType.ClientDeviceAnswer
                    Dim e As LineDeviceAudioEventArgs = command.e
                    ' Uses the two-argument form with the device GUID first, the same order as the
                    ' device event handlers such as SendServerDeviceAnswer.
                    Answer(device.GUID, e.LineGuid)

                Case StoCDeviceCommand.MethodType.ClientDeviceAnswerNext
                    AnswerNext(device.GUID)

                Case StoCDeviceCommand.MethodType.ClientDeviceDial
                    Dim e As LineDialEventArgs = command.e
                    ' SendDialResult is passed as the result callback so that the outcome of this
                    ' dial is sent back to the server.
                    DialLine(device.GUID, e.lineGUID, e.number, AddressOf SendDialResult, e.codec)

                Case StoCDeviceCommand.MethodType.ClientDeviceReinviteCall
                    Dim e As CallAudioEventArgs = command.e
                    ReinviteCall(device, e)

                Case StoCDeviceCommand.MethodType.ClientDeviceTransferFromLine
                    Dim e As LineDeviceAudioEventArgs = command.e
                    TransferLine(device.GUID, e.LineGuid)

                Case StoCDeviceCommand.MethodType.ClientDeviceUnhold
                    Dim e As LineDeviceAudioEventArgs = command.e
                    UnHold(device.GUID, e.LineGuid)

                Case StoCDeviceCommand.MethodType.FaderStateChanged
                    Dim e As FaderStateChangedEventArgs = command.e
                    device.FaderClosed = e.Closed

                Case StoCDeviceCommand.MethodType.DialResult
                    Dim e As DialResultEventArgs = CType(command.e, DialResultEventArgs)
                    DialogDial.DialSuccess(e.Number)

                Case StoCDeviceCommand.MethodType.CallRecordingAvailable
                    Dim e As CallRecordingEventArgs = command.e
                    ' A download is requested from the server for the same device before local
                    ' subscribers and the device itself are told that the recording exists.
                    SendAsyncCommand(New CtoSDeviceCommand(command.ObjectGuid, CtoSDeviceCommand.MethodType.DownloadAudio, e))
                    OnCallRecordingAvailable(e)
                    device.CallRecordingAvailableClient(e)
                Case StoCDeviceCommand.MethodType.RecordedAudioPart
                    ' Recorded audio and not-available notices are raised on pool threads, so slow
                    ' subscribers do not hold up the queue. RecordedAudioPart's sender is the
                    ' device GUID, not this provider.
                    ThreadPool.QueueUserWorkItem(AddressOf OnRecordedAudioPart, command)

                Case StoCDeviceCommand.MethodType.RecordingNotAvailable
                    Dim e As CallRecordingEventArgs = command.e
                    ThreadPool.QueueUserWorkItem(AddressOf OnRecordingNotAvailable, e)

                Case StoCDeviceCommand.MethodType.StartVoipAudio
                    Dim Cmd As StartAudioEventArgs = command.e
                    OnStartVoipAudio(device.GUID, Cmd)

                Case StoCDeviceCommand.MethodType.StopVoipAudio
                    OnStopVoipAudio(device.GUID)

                Case StoCDeviceCommand.MethodType.ConferenceModeChanged
                    Dim e As ConferenceModeEventArgs = command.e
                    _Devices(command.ObjectGuid).SetConferenceModeWithoutForwarding(e.ConferencingOn)

                Case Else
                    Log.General.WriteError("{0} - ProcessDeviceCommand - unknown command type - {1}", ToString(), command.Type)

            End Select
        Else
            Log.General.WriteError("{0} - ProcessDeviceCommand - device {1} not found", ToString(), command.ObjectGuid)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the result in a plain CtoSBaseCommand addressed by the result's device GUID.
    ''' </summary>
    Private Sub SendDialResult(ByVal e As DialResultEventArgs)

        SendAsyncCommand(New CtoSBaseCommand(e.DeviceGuid, e))
    End Sub

    ''' <summary>
    ''' Commands for a GUID missing from _Lines are logged and dropped. Cases that need the line's
    ''' phone call session log a warning and do nothing when the line has none.
    ''' </summary>
    Private Sub ProcessLineCommand(ByVal command As StoCLineCommand)
        Dim line As VirtualLine = Nothing

        If _Lines.TryGetValue(command.ObjectGuid, line) Then
            Select Case command.Type

                Case StoCLineCommand.MethodType.LocalAudioEndpointChanged
                    Dim e As PhoneBOX.Audio.EndPointChangedEventArgs = command.e

                    If line.PhonecallSession IsNot Nothing Then
                        line.PhonecallSession.LocalAudioEndpoint = e.NewEndPoint
                    Else
                        Log.General.WriteWarning("OnLineLocalAudioEndPointChanged - {0} - no phonecallsession ({1})", line.ToString(), e.NewEndPoint)
                    End If

                Case StoCLineCommand.MethodType.LocalSDPBodyChanged
                    Dim e As VelroTo.SIP.SDPBodyEventArgs = command.e
                    Log.General.WriteLine("OnLineSessionLocalSDPBodyChanged - {0}", line.ToString())
                    If line.PhonecallSession IsNot Nothing Then
                        Log.General.WriteLine(e.SDPBody IsNot Nothing)
                        line.PhonecallSession.OnLocalSDPBodyChanged(e.SDPBody)
                    Else
                        Log.General.WriteWarning("OnLineSessionLocalSDPBodyChanged - {0} - no phonecallsession", line.ToString())
                    End If

                Case StoCLineCommand.MethodType.ProviderStatus
                    Dim e As ProviderStatusChangedEventArgs = CType(command.e, ProviderStatusChangedEventArgs)
                    line.UpdateProviderStatus(e.ProviderStatus, e.IdleText)

                Case StoCLineCommand.MethodType.RemoteSDPBodyChanged
                    Log.General.WriteLine("OnLineSessionRemoteSDPBodyChanged - {0}", line.ToString())
                    Dim e As VelroTo.SIP.SDPBodyEventArgs = command.e
                    If line.PhonecallSession IsNot Nothing Then
                        Log.General.WriteLine(e.SDPBody IsNot Nothing)
                        line.PhonecallSession.OnRemoteSDPBodyChanged(e.SDPBody)
                    Else
                        Log.General.WriteWarning("OnLineSessionRemoteSDPBodyChanged - {0} - no phonecallsession", line.ToString())
                    End If
                Case StoCLineCommand.MethodType.SessionAdded
                    Dim e As NewCallEventArgs = command.e
                    Log.General.WriteLine("OnLineSessionAdded - {0}", line.ToString)
                    ' The phone call record is attached to the session before the session is
                    ' handed to the line.
                    e.Session.SetPhonecall(e.PhonecallRecord)
                    line.AddSession(e.Session)

                Case StoCLineCommand.MethodType.SessionEstablished
                    If line.PhonecallSession IsNot Nothing Then
                        line.PhonecallSession.OnSessionEstablished()
                    Else
                        Log.General.WriteWarning("OnLineSessionEstablished - {0} - no phonecallsession", line.ToString())
                    End If

                Case StoCLineCommand.MethodType.SessionRemoving
                    If line.PhonecallSession IsNot Nothing Then
                        line.RemoveSession()
                    Else
                        Log.General.WriteWarning("OnLineSessionRemoving - {0} - no phonecallsession", line.ToString())
                    End If

                Case StoCLineCommand.MethodType.StateChanged
                    Dim e As VirtualLineStateChangeEventArgs = command.e
                    ' For example, in solo mode local takes the active device's LocalDevice, and
                    ' stays False if that device is not registered; otherwise local is True.
                    Dim local As Boolean = False
                    Dim device As VirtualDevice = Nothing

                    'If this buddy represents the master then assume the local condition to be true if the active device is local to the master
                    If (Globals.isSolo) Then
                        If _Devices.TryGetValue(e.ActiveDevice, device) Then
                            local = device.LocalDevice
                        End If
                    Else
                        'Buddies assume local to be true at all times.
                        local = True
                    End If

                    ' The colour is set before the state change.
                    line.SetActiveColour(e.ActiveColour, e.ActiveDevice, local)
                    line.State = e.NewState

                    ' Runs after the state change, so for an IsVSet active device the Aqua colour
                    ' replaces the one just set.
                    If _Devices.TryGetValue(e.ActiveDevice, device) Then
                        If device.IsVSet Then
                            line.SetActiveColour(Drawing.Color.Aqua, e.ActiveDevice, local)
                        End If
                    End If

                Case StoCLineCommand.MethodType.PhonecallPropertyChanged
                    Dim e As CallLogEventArgs = command.e
                    ' Cleared before applying, so OnLinePhoneCallPropertyChanged will not send
                    ' this change back to the server.
                    e.NotifyServer = False
                    OnServerLinePhoneCallPropertyChanged(line, e)

                Case StoCLineCommand.MethodType.AcceptCallsChanged
                    Dim e As AcceptCallsChangedEventArgs = command.e
                    line.AcceptCalls = e.AcceptCalls

                Case Else
                    Log.General.WriteError("{0} - ProcessLineCommand - unknown command type - {1}", ToString(), command.Type)

            End Select
        Else
            Log.General.WriteError("{0} - ProcessLineCommand - line {1} not found", ToString(), command.ObjectGuid)
        End If

    End Sub

#End Region

#End Region

#Region "Call Provider Methods"

    ''' <summary>
    ''' A linear scan that returns the first device whose GetSession finds the session, or Nothing
    ''' when none does.
    ''' </summary>
    Protected Function FindDevice(ByVal session As PhonecallSession) As VirtualDevice
        For Each device As VirtualDevice In _Devices.Values
            If device.GetSession(session) IsNot Nothing Then
                Return device
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A call held by a device with LocalCommands is dropped on that device; anything else,
    ''' including an unknown call, goes to the base implementation.
    ''' </summary>
    Public Overrides Sub DropCallAsync(ByVal phonecallSessionGuid As Guid)
        Dim line As VirtualLine = FindLine(phonecallSessionGuid)
        Dim device As VirtualDevice = If(line IsNot Nothing, FindDevice(line.PhonecallSession), Nothing)

        If device IsNot Nothing AndAlso device.LocalCommands Then
            device.LocalDrop()
        Else
            MyBase.DropCallAsync(phonecallSessionGuid)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing device sends nothing. The same line number is used for local DTMF and for DTMF
    ''' sent to the server.
    ''' </summary>
    Public Overrides Sub SendDTMF(ByVal key As Char, ByVal line As Integer, ByVal device As VirtualDevice)
        If device IsNot Nothing AndAlso device.LocalCommands Then
            device.LocalSendDTMF(key, line)
        ElseIf device IsNot Nothing Then
            SendAsyncCommand(New CtoSDeviceCommand(device.GUID, CtoSDeviceCommand.MethodType.SendDTMF, New DTMFEventArgs(line, device.GUID, key)))
        End If
    End Sub

    ''' <summary>
    ''' Runs on a pool thread queued by ProcessDeviceCommand, with the event arguments as its state.
    ''' </summary>
    Private Sub OnRecordingNotAvailable(ByVal state As Object)
        Dim e As CallRecordingEventArgs = state

        RaiseEvent RecordingNotAvailable(Me, e)
    End Sub

    Private Sub OnRecordedAudioPart(ByVal cmd As Object)
        Dim command As StoCDeviceCommand = CType(cmd, StoCDeviceCommand)
        Dim e As RecordedAudioPartEventArgs = command.e
        RaiseEvent RecordedAudioPart(command.ObjectGuid, e)
    End Sub

    Public Sub HandsetDeviceAddedClient(ByVal handsetName As String, ByVal deviceMode As HandsetOperationMode)
        OnHandsetDeviceAdded(handsetName, deviceMode)
    End Sub

    ''' <summary>
    ''' Checks only .pcm files directly in Globals.AudioFolder. TimeSpan.Days counts whole days, so
    ''' a file 7 days 23 hours old is kept and one 8 days old is deleted. A failing Delete throws
    ''' out of the loop, leaving the later files unchecked.
    ''' </summary>
    Public Overrides Sub PurgeAudioRecordings()
        Log.General.WriteLine(String.Format("Purging audio recordings ..."))
        Dim dirInfo As New DirectoryInfo(Globals.AudioFolder)
        For Each fInfo As FileInfo In dirInfo.GetFiles("*.pcm")
            If (Now - fInfo.CreationTime).Days > 7 Then
                fInfo.Delete()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends one request per registered device that is not a handset, each carrying the same
    ''' recording and call GUIDs.
    ''' </summary>
    Public Overrides Sub RequestAudio(ByVal recordingGuid As Guid, callGuid As Guid)
        For Each device As KeyValuePair(Of Guid, VirtualDevice) In _Devices
            If Not device.Value.Handset Then
                SendAsyncCommand(New CtoSDeviceCommand(device.Key, CtoSDeviceCommand.MethodType.RequestCallLogAudio, New CallRecordingEventArgs(callGuid, recordingGuid, Nothing, Nothing)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets the Global Address Book that is attached to the call provider. E.g. Site WebService
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CallProviderDirectoryEntries() As List(Of CallProviderAddressBookEntry)
        ' Returns the list stored by the last processed CallProviderDirectory event, not a copy of
        ' it.
        Return _callProviderDirectory
    End Function

    ''' <summary>
    ''' Returns the name of the call provider directory
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _callProviderDirectoryName As String
    ''' <summary>
    ''' Nothing until a directory has been received.
    ''' </summary>
    Public Overrides Function CallProviderDirectoryName() As String
        Return _callProviderDirectoryName
    End Function

    ''' <summary>
    ''' Returns the header names foundin the CallProvider (or 'site') directory e.g a given site's department names, or a telephony connection's department names
    ''' </summary>
    ''' <returns>A list of levels on which addresses in the directory reside, in ascending order from highest level to lowest</returns>
    ''' <remarks></remarks>
    Private _callProviderLevels As String()
    ''' <summary>
    ''' Nothing until a directory has been received; otherwise the levels exactly as the server sent
    ''' them.
    ''' </summary>
    Public Overrides Function CallProviderLevels() As String()
        Return _callProviderLevels
    End Function

    ''' <summary>
    ''' The three directory edits are only sent to the server; the local list changes only when a
    ''' new CallProviderDirectory event is processed.
    ''' </summary>
    Public Overrides Sub AddCallProviderDirectoryEntry(toAdd As CallProviderAddressBookEntry)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.CallProviderDirectoryChange, New CallProviderDirectoryChangedEventArgs(toAdd, CallProviderDirectoryChangedEventArgs.CallProviderDirectoryChangeType.Create)))
    End Sub

    Public Overrides Sub DeleteCallProviderDirectoryEntry(toDelete As Integer)
        ' The entry to delete is identified by an integer alone, not by a whole entry.
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.CallProviderDirectoryChange, New CallProviderDirectoryChangedEventArgs(toDelete)))
    End Sub

    Public Overrides Sub UpdateCallProviderDirectoryEntry(toUpdate As CallProviderAddressBookEntry)
        SendAsyncCommand(New CtoSEvents(CtoSEvents.MethodType.CallProviderDirectoryChange, New CallProviderDirectoryChangedEventArgs(toUpdate, CallProviderDirectoryChangedEventArgs.CallProviderDirectoryChangeType.Update)))
    End Sub

    ''' <summary>
    ''' Runs on the queue thread. All three fields are replaced before
    ''' OnCallProviderDirectoryRefreshed runs, so refresh handlers read the new directory. A Nothing
    ''' Directory throws at the log line and leaves the old values in place.
    ''' </summary>
    Private Sub SetUpCallProviderDirectory(ByVal directoryInfo As CallProviderDirectoryEventArgs)
        Log.General.WriteLine("Call provider directory received - Name = {0}, Entries = {1}", directoryInfo.DirectoryName, directoryInfo.Directory.Count)
        _callProviderDirectory = directoryInfo.Directory
        _callProviderDirectoryName = directoryInfo.DirectoryName
        _callProviderLevels = directoryInfo.DirectoryLevels
        OnCallProviderDirectoryRefreshed()
    End Sub

#End Region

End Class
