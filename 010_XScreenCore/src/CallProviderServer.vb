' An abstract server-side call provider that keeps the connected buddy proxies, a dictionary of
' service providers, and the local and buddy virtual devices. It routes each device's events
' either to its own handlers or to the owning buddy proxy. A buddy joins through RegisterClient,
' which a licence limit caps. SendLinesAndDevicesToBuddy then brings it up to date by replaying
' lines, accept-calls status, devices and live sessions, and DisconnectBuddy later undoes that
' wiring. Answer, dial and drop do their shared checks here and hand the provider-specific work to
' MustOverride members, with Dial running asynchronously and reporting through a dial-result
' delegate.
Imports VelroTo.Common
Imports PhoneBOX.Audio
Imports System.Net
Imports XScreen.Core.Data

Public MustInherit Class CallProviderServer
  Inherits CallProvider

#Region "Events"
  ''' <summary>
  ''' Raised with True when RegisterClient admits a buddy and with False near the end of
  ''' DisconnectBuddy.
  ''' </summary>
  Public Event BuddyConnection(ByVal buddy As CallProviderClientProxy, ByVal connected As Boolean)
  ''' <summary>
  ''' Carries the LastError text of the AudioMOH instance passed to OnMOHAnomalyNotification.
  ''' </summary>
  Public Event MOHAnomalyNotification(ByVal message As String)
#End Region


  Public Sub New(ByVal dialResult As DialResultDelegate)
    MyBase.New(dialResult)
  End Sub

  ''' <summary>
  ''' Loops over a ToArray snapshot, so the loop is unaffected if the buddy list changes while
  ''' buddies are disposed. A failure on one buddy is logged as a warning and the rest are still
  ''' disposed. ClearProviders runs only after every buddy has been handled.
  ''' </summary>
  Public Overridable Sub Close()
    For Each b As CallProviderClientProxy In _Buddies.ToArray()
      Try
        Log.General.WriteLine("Buddy {0} disconnecting", b.Name)
        b.Dispose()
      Catch ex As Exception
        Log.General.WriteWarning("Close (buddy {0}) - {1}", b.Name, ex.ToString())
      End Try
    Next
    ClearProviders()
  End Sub

  ''' <summary>
  ''' Returns the live list rather than a copy, so a caller that adds to it bypasses the licence
  ''' check in RegisterClient.
  ''' </summary>
  Public ReadOnly Property Buddies() As List(Of CallProviderClientProxy)
    Get
      Return _Buddies
    End Get
  End Property

  ''' <summary>
  ''' The base class has no parameter and returns Nothing; subclasses may override it.
  ''' </summary>
  Public Overridable ReadOnly Property ProviderSpecificParameter() As String
    Get
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' SetAcceptCalls looks up entries with a lower-cased provider name, so that lookup finds only
  ''' keys that are stored in lower case.
  ''' </summary>
  Protected _Providers As New Dictionary(Of String, Service)
  Private _Buddies As New List(Of CallProviderClientProxy)

  ''' <summary>
  ''' Admits a client only while the count is below the licensed limit. With 3 buddies allowed and 3
  ''' connected, it throws an ApplicationException, and the client is neither added nor announced.
  ''' The name is used only in the log line.
  ''' </summary>
  Public Overloads Sub RegisterClient(ByVal client As CallProviderClientProxy, ByVal name As String)
    If Licensing.BuddiesAllowed > _Buddies.Count Then
      _Buddies.Add(client)
      Log.General.WriteLine("Buddy {0} connected. {1} buddies connected.", name, _Buddies.Count)
      RaiseEvent BuddyConnection(client, True)
    Else
      Throw New ApplicationException(String.Format("All {0} buddy connections are in use.", Licensing.BuddiesAllowed))
    End If

  End Sub

  ''' <summary>
  ''' Builds the event from the three overridable directory members; in this base class they yield
  ''' an empty list, an empty name and an empty array.
  ''' </summary>
  Public Sub SendCallProviderDirectoryToBuddy(ByVal client As CallProviderClientProxy)
    Log.General.WriteLine("Sending call provider directory to buddy")
    client.SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.CallProviderDirectory, New CallProviderDirectoryEventArgs(CallProviderDirectoryEntries(), CallProviderDirectoryName(), CallProviderLevels())))
  End Sub

  Public Sub SendCallProviderDirectoryToBuddies()
    Log.General.WriteLine("Sending call provider directory to buddies")
    ' Fresh event args are built for each client, so no argument object is shared between buddies.
    For Each client As CallProviderClientProxy In _Buddies
      client.SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.CallProviderDirectory, New CallProviderDirectoryEventArgs(CallProviderDirectoryEntries(), CallProviderDirectoryName(), CallProviderLevels())))
    Next
  End Sub

  ''' <summary>
  ''' Replays server state in a fixed order: lines, the AllLinesSent marker, accept-calls status,
  ''' devices, live line calls, live device sessions, then SendLinesAndDevicesComplete. Each stage
  ''' has its own Try, so a failing stage is logged and the later stages and markers are still sent.
  ''' </summary>
  Public Sub SendLinesAndDevicesToBuddy(ByVal client As CallProviderClientProxy)
    Try
      Try
        ' After each line is announced, client handlers are attached so later line changes reach
        ' this buddy. The 35 ms pause per line means 20 lines keep this loop busy for at least 0.7
        ' s.
        For Each l As VirtualLine In _Lines.Values
          Log.General.WriteLine("{0} Sending Line to buddy {1}", ToString(), l.GUID)
          client.OnLineAdded(New LineEventArgs(l, l.PhonecallSession))
          l.AddClientHandlers(client)
          Threading.Thread.Sleep(35)
          ' The provider-name comparison is case-insensitive. For "VX", accept-calls state goes
          ' out per line here; for any other name, it goes out per service provider in the stage
          ' below.
          If Globals.CallProviderName.ToUpper = "VX" Then
            client.SendAsyncCommand(New StoCLineCommand(l.GUID, StoCLineCommand.MethodType.AcceptCallsChanged, New AcceptCallsChangedEventArgs(Globals.CallProviderName, l.AcceptCalls)))
          End If
        Next
      Catch ex As Exception
        Log.General.WriteError("Sending lines - " & ex.ToString)
      End Try
      client.SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.AllLinesSent, EventArgs.Empty))
      Try
        If Globals.CallProviderName.ToUpper <> "VX" Then
          For Each sp As Service In _Providers.Values
            client.OnAcceptCallsChanged(Me, New AcceptCallsChangedEventArgs(sp.ProfileName, sp.AcceptCalls))
          Next
        End If
      Catch ex As Exception
        Log.General.WriteError("Sending provider accept status - " & ex.ToString)
      End Try
      Try
        ' iTemp counts only the devices actually sent, so the INI key "device1buddy1" applies to
        ' the first local device with OwnerIndex above 0, not to device number 1. The setting
        ' defaults to 1, which makes showOnMaster True unless the key holds another value.
        Dim iTemp As Integer = 1
        For Each d As VirtualDevice In _Devices.Values
          If d.OwnerId = Globals.ClientGuid AndAlso d.OwnerIndex > 0 Then
            Log.General.WriteLine("{0} Sending Device to buddy {1}", ToString(), d.GUID)
            client.AddServerDevice(New DeviceEventArgs(d, d.PhonecallSessions, Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "audio", "device" & iTemp & "buddy1", 1) = 1))
            iTemp += 1
            ' These four handlers forward later session, fader and recording events from local
            ' devices to this buddy; DisconnectBuddy removes the same four.
            AddHandler d.SessionAdded, AddressOf client.OnDeviceSessionAdded
            AddHandler d.SessionRemoved, AddressOf client.OnDeviceSessionRemoved
            AddHandler d.FaderStateChanged, AddressOf client.OnDeviceFaderStateChanged
            AddHandler d.CallRecordingAvailable, AddressOf client.CallRecordingAvailable
            Threading.Thread.Sleep(35)
          End If
        Next
      Catch ex As Exception
        Log.General.WriteError("Sending devices - " & ex.ToString)
      End Try
      Try
        ' Runs after devices are sent, so calls already in progress are replayed with their
        ' current state, colour and active device.
        For Each l As VirtualLine In _Lines.Values
          If l.HasSession Then
            client.OnLineSessionAdded(l, New LineEventArgs(l, l.PhonecallSession))
            client.OnLineStateChanged(l, New VirtualLineStateChangeEventArgs(l.State, l.ActiveColour, l.ActiveDevice))
          End If
        Next
      Catch ex As Exception
        Log.General.WriteError("Sending existing calls on lines - " & ex.ToString)
      End Try
      Try
        ' Unlike the device stage, this includes local devices with OwnerIndex 0. A session is
        ' re-announced only if a line holds that session GUID, and sessions without a line are
        ' skipped.
        For Each d As VirtualDevice In _Devices.Values
          If d.OwnerId = Globals.ClientGuid Then
            For Each psn As PhonecallSession In d.PhonecallSessions.Values
              Dim l As VirtualLine
              l = FindLine(psn.PhonecallSessionGuid)
              If l IsNot Nothing Then
                client.OnDeviceSessionAdded(d, New SessionAddedEventArgs(l.GUID, psn.Established, psn.LocalAudioEndpoint, psn.PhonecallSessionGuid))
              End If
            Next
          End If
        Next
      Catch ex As Exception
        Log.General.WriteError("Sending exsiting calls on devices - " & ex.ToString)
      End Try
      client.SendAsyncCommand(New StoCEvents(StoCEvents.MethodType.SendLinesAndDevicesComplete, EventArgs.Empty))
    Catch ex As Exception
      Log.General.WriteError("SendLinesAndDevicesToBuddy - {0}", ex.ToString)
    End Try
  End Sub


#Region "Device Management"
  ''' <summary>
  ''' Creates the device through the overload below, then attaches the audio device by looking up
  ''' the device number that overload just indexed.
  ''' </summary>
  Protected Overloads Sub InitServerDevice( _
       ByVal devicenumber As Integer, _
       ByVal activeColour As System.Drawing.Color, _
       ByVal maxCalls As Integer, _
       ByVal displayPrefix As String, ByVal deviceName As String, ByVal audioDevice As AudioDevice, ByVal deviceType As VirtualDevice.DeviceTypes)
    InitServerDevice(devicenumber, activeColour, maxCalls, displayPrefix, deviceName, deviceType)
    _DevicesByIndex(devicenumber).AudioDevice = audioDevice
  End Sub

  ''' <summary>
  ''' Creates a device owned by this client and registers it in both the GUID and number maps, where
  ''' a duplicate key makes Add throw. It announces the device and wires its call actions to this
  ''' server's own handlers. Device number 0 becomes the handset.
  ''' </summary>
  Protected Overloads Function InitServerDevice( _
    ByVal deviceNumber As Integer, _
    ByVal activeColour As System.Drawing.Color, _
    ByVal maxCalls As Integer, _
    ByVal displayPrefix As String, ByVal deviceName As String, ByVal deviceType As VirtualDevice.DeviceTypes) As VirtualDevice

    Dim d As New VirtualDevice(activeColour, Globals.ClientGuid, deviceNumber, displayPrefix, maxCalls, deviceType)
    d.DeviceType = deviceType
    d.LocalDevice = True
    d.DialResultHandler = DialResult
    d.Handset = (deviceNumber = 0)
    d.CallProvider = Me
    d.DeviceName = deviceName
    _Devices.Add(d.GUID, d)
    _DevicesByIndex.Add(deviceNumber, d)
    OnDeviceAdded(New DeviceEventArgs(d, Nothing, True))
    AddHandler d.DialLine, AddressOf DialLine
    AddHandler d.UnHold, AddressOf UnHold
    AddHandler d.Answer, AddressOf Answer
    AddHandler d.AnswerNext, AddressOf AnswerNext
    AddHandler d.TransferFromDevice, AddressOf TransferDevice
    AddHandler d.TransferFromLine, AddressOf TransferLine
    AddHandler d.DropCall, AddressOf DropCall
    AddHandler d.LockCall, AddressOf LockCall
    AddHandler d.ReinviteCall, AddressOf ReinviteCall
    AddHandler d.ConferenceModeChanged, AddressOf OnConferenceModeChanged
    AddHandler d.CallRecordingAvailable, AddressOf CallRecordingAvailableServer

    ' Devices whose name starts with "VSET" start out marked unavailable.
    If d.DeviceName.StartsWith("VSET") Then
      d.VisualDevice.SetAvailabilty(False)
    End If

    Return d

  End Function

  ''' <summary>
  ''' No-op in the base class.
  ''' </summary>
  Public Overridable Overloads Sub AddBuddyVSetDevice(ByVal client As CallProviderClientProxy, ByVal device As VirtualDevice, ByVal showOnMaster As Boolean)
    ' To be overridden
  End Sub

  ''' <summary>
  ''' Routes dial, answer, unhold, transfer and reinvite on a buddy's device to the client proxy,
  ''' while drop, lock and conference mode go to this server. The device is not entered in the
  ''' number index. showOnMaster sets LocalDevice and decides whether DeviceAdded is raised.
  ''' </summary>
  Public Overridable Overloads Sub AddBuddyDevice(ByVal client As CallProviderClientProxy, ByVal device As VirtualDevice, ByVal showOnMaster As Boolean)
    _Devices.Add(device.GUID, device)
    device.LocalDevice = showOnMaster
    device.DialResultHandler = DialResult
    device.CallProvider = Me

    AddHandler device.SessionAdded, AddressOf client.OnDeviceSessionAdded
    AddHandler device.SessionRemoved, AddressOf client.OnDeviceSessionRemoved
    AddHandler device.DialLine, AddressOf client.ClientDeviceDialLine
    AddHandler device.UnHold, AddressOf client.ClientDeviceUnHold
    AddHandler device.Answer, AddressOf client.ClientDeviceAnswer
    AddHandler device.AnswerNext, AddressOf client.ClientDeviceAnswerNext
    AddHandler device.TransferFromDevice, AddressOf client.ClientDeviceTransferFromDevice
    AddHandler device.TransferFromLine, AddressOf client.ClientDeviceTransferFromLine
    AddHandler device.DropCall, AddressOf DropCall
    AddHandler device.LockCall, AddressOf LockCall
    AddHandler device.ReinviteCall, AddressOf client.ClientDeviceReinviteCall
    AddHandler device.ConferenceModeChanged, AddressOf OnConferenceModeChanged
    If showOnMaster Then
      OnDeviceAdded(New DeviceEventArgs(device, Nothing, True))
    End If
  End Sub

  ''' <summary>
  ''' Relays only when Forward is set, and clears it first, so every copy sent to buddies carries
  ''' Forward = False. The sender must be a boxed device GUID, or the CType cast throws.
  ''' </summary>
  Public Sub OnConferenceModeChanged(ByVal sender As Object, ByVal e As ConferenceModeEventArgs)
    If e.Forward = True Then
      e.Forward = False
      For Each c As CallProviderClientProxy In _Buddies
        c.SendAsyncCommand(New StoCDeviceCommand(CType(sender, Guid), StoCDeviceCommand.MethodType.ConferenceModeChanged, e))
      Next
    End If
  End Sub

  ''' <summary>
  ''' The new device number is the count plus one, or the next free number above it, taken under
  ''' the lock. With 4 devices indexed, the new one becomes number 5 unless 5 is in use. A number
  ''' already in use is skipped.
  ''' </summary>
  Public Overridable Sub AddBuddyVoipDevice(ByVal client As CallProviderClientProxy, ByVal device As VirtualDevice)
    _Devices.Add(device.GUID, device)
    Dim i As Integer
    SyncLock _DevicesByIndex
      i = _DevicesByIndex.Count + 1
      Do While _DevicesByIndex.ContainsKey(i)
        i += 1
      Loop
      _DevicesByIndex.Add(i, device)
      device.DeviceNumber = i
    End SyncLock

    device.LocalDevice = False
    device.DialResultHandler = DialResult
    device.CallProvider = Me


    ' VoIP buddy devices are always non-local handsets. Unlike AddBuddyDevice, no DeviceAdded is
    ' raised and no ConferenceModeChanged handler is attached.
    device.Handset = True

    AddHandler device.SessionAdded, AddressOf client.OnDeviceSessionAdded
    AddHandler device.SessionRemoved, AddressOf client.OnDeviceSessionRemoved
    AddHandler device.DialLine, AddressOf client.ClientDeviceDialLine
    AddHandler device.UnHold, AddressOf client.ClientDeviceUnHold
    AddHandler device.Answer, AddressOf client.ClientDeviceAnswer
    AddHandler device.AnswerNext, AddressOf client.ClientDeviceAnswerNext
    AddHandler device.TransferFromDevice, AddressOf client.ClientDeviceTransferFromDevice
    AddHandler device.TransferFromLine, AddressOf client.ClientDeviceTransferFromLine
    AddHandler device.DropCall, AddressOf DropCall
    AddHandler device.LockCall, AddressOf LockCall
    AddHandler device.ReinviteCall, AddressOf client.ClientDeviceReinviteCall
  End Sub

  ''' <summary>
  ''' An unknown device GUID is ignored.
  ''' </summary>
  Public Sub ClientDevice_FaderStateChanged(ByVal deviceGuid As Guid, ByVal e As FaderStateChangedEventArgs)
    Dim d As VirtualDevice = Nothing
    If _Devices.TryGetValue(deviceGuid, d) Then
      d.FaderClosed = e.Closed
    End If
  End Sub
#End Region

#Region "Call Handling"

#Region "Accept Calls"
  ''' <summary>
  ''' "ALL" updates every provider and raises one notification per provider with its profile name.
  ''' Any other name is looked up lower-cased, so an unknown name throws KeyNotFoundException. The
  ''' notification repeats the name as given.
  ''' </summary>
  Public Overrides Sub SetAcceptCalls(ByVal e As AcceptCallsChangedEventArgs)
    If e.Provider = "ALL" Then
      For Each sp As Service In _Providers.Values
        sp.AcceptCalls = e.AcceptCalls
        OnAcceptCallsChanged(New AcceptCallsChangedEventArgs(sp.ProfileName, e.AcceptCalls))
      Next
    Else
      _Providers(e.Provider.ToLower).AcceptCalls = e.AcceptCalls
      OnAcceptCallsChanged(New AcceptCallsChangedEventArgs(e.Provider, e.AcceptCalls))
    End If
  End Sub
#End Region

#Region "Drop"
  ''' <summary>
  ''' Each line with a session is dropped through the provider whose line-number range contains that
  ''' line.
  ''' </summary>
  Public Sub DropAllCalls()
    For Each l As VirtualLine In _Lines.Values
      If l.HasSession Then
        Dim p As Service = GetProvider(l.LineNumber)
        p.Drop(l.PhonecallSession)
      End If
    Next
  End Sub

  ''' <summary>
  ''' An unknown session GUID is ignored, and a line in the active_locked state is left connected.
  ''' </summary>
  Public Overrides Sub DropCall(ByVal phonecallSessionGuid As System.Guid)
    Dim l As VirtualLine = FindLine(phonecallSessionGuid)
    If l IsNot Nothing Then
      If l.State <> VirtualLine.LineState.active_locked Then
        DropInternal(l.PhonecallSession)
      End If
    End If
  End Sub

  Protected MustOverride Function DropInternal(ByVal phonecall As PhonecallSession) As Boolean

#End Region

#Region "Answer"
  ''' <summary>
  ''' The GUID indexers throw on an unknown line or device. Nothing happens unless
  ''' EnsureDeviceAvailable returns True, and the line takes the device's current colour before
  ''' AnswerInternal runs.
  ''' </summary>
  Public Overloads Overrides Sub Answer( _
    ByVal line As System.Guid, _
    ByVal device As System.Guid, _
    ByVal localAudioEndpoint As System.Net.IPEndPoint, _
    ByVal mappedAudioEndpoint As IPEndPoint)
    Dim d As VirtualDevice = _Devices(device)
    If EnsureDeviceAvailable(d) Then

      Dim l As VirtualLine = _Lines(line)
      l.SetActiveColour(d.ActiveColourCurrent, device, _Devices(device).LocalDevice)
      AnswerInternal(l, l.PhonecallSession, d, localAudioEndpoint, mappedAudioEndpoint)
    End If
  End Sub

  Protected MustOverride Sub AnswerInternal(ByVal virtualLine As VirtualLine, ByVal phonecallSession As PhonecallSession, ByVal device As VirtualDevice, ByVal localAudioEndpoint As IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint)
#End Region

#Region "Dial"
  ''' <summary>
  ''' Matches DialSync's signature, so Dial can start it on a thread-pool thread with BeginInvoke.
  ''' </summary>
  Protected Delegate Sub DialSyncDelegate(ByVal deviceGUID As System.Guid, ByVal lineGUID As System.Guid, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint, ByVal dialResult As DialResultDelegate, ByVal codec As CodecDefinition)

  ''' <summary>
  ''' Returns at once without waiting; the caller learns the outcome only through dialResult.
  ''' </summary>
  Public Overloads Overrides Sub Dial(ByVal deviceGUID As System.Guid, ByVal lineGUID As System.Guid, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint, ByVal dialResult As DialResultDelegate, ByVal codec As CodecDefinition)
    Dim dlgt As New DialSyncDelegate(AddressOf DialSync)
    dlgt.BeginInvoke(deviceGUID, lineGUID, number, localAudioEndpoint, mappedAudioEndpoint, dialResult, codec, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Success is reported only when the device is below its session limit and DialInternal returns
  ''' normally. A SIP ResponseException yields a "SIP Provider responded" message, and any other
  ''' exception passes on its own message. Every result reads localAudioEndpoint.Port, including in
  ''' the catch blocks, so that endpoint must not be Nothing.
  ''' </summary>
  Protected Overridable Sub DialSync(ByVal deviceGUID As System.Guid, ByVal lineGUID As System.Guid, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint, ByVal dialResult As DialResultDelegate, ByVal codec As CodecDefinition)
    Try
      Dim d As VirtualDevice = _Devices(deviceGUID)
      Dim l As VirtualLine = _Lines(lineGUID)
      If Not d.HasMaxSessions Then
        DialInternal(l, d, number, localAudioEndpoint, mappedAudioEndpoint, codec)
        If Not dialResult Is Nothing Then
          dialResult.BeginInvoke(New DialResultEventArgs(deviceGUID, number, True, String.Empty, localAudioEndpoint.Port), Nothing, Nothing)
        End If
      Else
        If Not dialResult Is Nothing Then
          dialResult.BeginInvoke(New DialResultEventArgs(deviceGUID, number, False, String.Empty, localAudioEndpoint.Port), Nothing, Nothing)
        End If
      End If
    Catch ex As VelroTo.SIP.ResponseException
      Log.General.WriteError("Dial - {0}", ex.Message)
      If Not dialResult Is Nothing Then
        dialResult.BeginInvoke(New DialResultEventArgs(deviceGUID, number, False, String.Format("SIP Provider responded '{0}'", ex.Message), localAudioEndpoint.Port), Nothing, Nothing)
      End If
    Catch ex As Exception
      Log.General.WriteError(ex.ToString)
      If Not dialResult Is Nothing Then
        dialResult.BeginInvoke(New DialResultEventArgs(deviceGUID, number, False, ex.Message, localAudioEndpoint.Port), Nothing, Nothing)
      End If
    End Try
  End Sub

  Protected MustOverride Sub DialInternal(ByVal line As VirtualLine, ByVal device As VirtualDevice, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAddress As IPEndPoint, ByVal codec As CodecDefinition)
#End Region

#Region "ReInvite"
  Public MustOverride Sub ReinviteCall(ByVal send As Object, ByVal e As CallAudioEventArgs)
#End Region
#End Region

#Region "Service Provider Management"

  Protected Function GetProvider(ByVal lineNumber As Integer) As Service
    For Each p As Service In _Providers.Values
      If p.FirstLineNumber <= lineNumber AndAlso p.LastLineNumber >= lineNumber Then
        Return p
      End If
    Next

    Return Nothing

  End Function

  ''' <summary>
  ''' Close runs whatever the disposing flag is, before the base class disposes.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Close()
    MyBase.Dispose(disposing)
  End Sub

  Public ReadOnly Property Providers() As Dictionary(Of String, Service)
    Get
      Return _Providers
    End Get
  End Property

#End Region

#Region "Server Customisation"
  Public MustOverride Sub CreateProviders()

  Public MustOverride Sub ClearProviders()

  Public MustOverride Sub InitServerDevices()

  ''' <summary>
  ''' Linear scan that returns the first device holding the session, or Nothing.
  ''' </summary>
  Protected Function FindDevice(ByVal session As PhonecallSession) As VirtualDevice
    For Each d As VirtualDevice In _Devices.Values
      If d.GetSession(session) IsNot Nothing Then
        Return d
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Matches the session by reference identity (Is), not by GUID.
  ''' </summary>
  Protected Overloads Function FindLine(ByVal session As PhonecallSession) As VirtualLine
    For Each l As VirtualLine In _Lines.Values
      If l.HasSession AndAlso l.PhonecallSession Is session Then
        Return l
      End If
    Next
    Return Nothing
  End Function

#End Region

#Region "Disconnections"
  ''' <summary>
  ''' Stores the length in whole seconds; CInt rounds, so 90.6 s is saved as 91. One link is then
  ''' created for each call GUID among the touched-call values.
  ''' </summary>
  Public Sub CallRecordingAvailableServer(ByVal sender As Object, ByVal e As CallRecordingEventArgs)
    With e.AudioRecordingEventArgs
      Recording.CreateRecordingRecord(.RecordingGuid, .RecordingTime, CInt(.RecordingLength.TotalSeconds), .BitRate, .SampleRate, .Channels)
      'Save CallLinks for calls touched to recording
      For Each g As Guid In .TouchedCalls.Values
        ' Create links between calls touched 
        Recording.AddCallRecordingLink(.RecordingGuid, g)
      Next
    End With
  End Sub

  ''' <summary>
  ''' Runs only if the buddy was in the list; otherwise it just logs a warning. It removes the
  ''' buddy's devices and line handlers, detaches the four handlers on local devices, and notifies
  ''' the client only when the server started the disconnect. It then raises BuddyConnection and
  ''' disposes the proxy.
  ''' </summary>
  Public Overridable Sub DisconnectBuddy(ByVal buddy As CallProviderClientProxy, ByVal clientInitiated As Boolean)
    Try
      If _Buddies.Remove(buddy) Then
        Log.General.WriteLine("Buddy {0} ({1}) disconnected. {2} buddies remaining.", buddy.ClientGuid, buddy.Name, _Buddies.Count)
        ' Weed out devices created for the buddy
        Dim aryDevices(_Devices.Count - 1) As VirtualDevice
        _Devices.Values.CopyTo(aryDevices, 0)
        For Each d As VirtualDevice In aryDevices
          If d.OwnerId = buddy.ClientGuid Then
            _Devices.Remove(d.GUID)
            SyncLock _DevicesByIndex
              Dim indexed As VirtualDevice = Nothing
              ' Removes the index entry only if it still maps to this same device, so a number
              ' reused by another device stays in place.
              If _DevicesByIndex.TryGetValue(d.DeviceNumber, indexed) AndAlso indexed Is d Then
                _DevicesByIndex.Remove(d.DeviceNumber)
              End If
            End SyncLock
            OnDeviceRemoved(New DeviceEventArgs(d, Nothing, True))
          End If
        Next

        ' Remove the use of this device for the specified buddy from this line
        For Each l As VirtualLine In _Lines.Values
          l.RemoveClientHandlers(buddy)
        Next

        For Each d As VirtualDevice In aryDevices
          If d.OwnerId = Globals.ClientGuid Then
            RemoveHandler d.SessionAdded, AddressOf buddy.OnDeviceSessionAdded
            RemoveHandler d.SessionRemoved, AddressOf buddy.OnDeviceSessionRemoved
            RemoveHandler d.FaderStateChanged, AddressOf buddy.OnDeviceFaderStateChanged
            RemoveHandler d.CallRecordingAvailable, AddressOf buddy.CallRecordingAvailable
          End If
        Next

        ' A failure while notifying the client is only logged, so the event and disposal below
        ' still happen.
        Try
          If Not clientInitiated Then
            buddy.ServerDisconnect()
          End If
        Catch ex As Exception
          Log.General.WriteWarning("Server disconnecting client - {0}", ex.Message)
        End Try

        RaiseEvent BuddyConnection(buddy, False)

        buddy.Dispose()
        buddy = Nothing
      Else
        Log.General.WriteWarning("Buddy {0} disconnected but not found in buddy list. {1} buddies remaining.", buddy.Name, _Buddies.Count)
      End If
    Catch ex As Exception
      Log.General.WriteError("DisconnectBuddy - {0}", ex.ToString)
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Passes straight through to OnChatReceived.
  ''' </summary>
  Public Overrides Sub Chat(ByVal guid As System.Guid, ByVal sender As String, ByVal name As String, ByVal text As String)
    OnChatReceived(New XScreen.Core.ChatEventArgs(guid, sender, name, text))
  End Sub

  Public Overrides Sub CallLogEntryChanged(ByVal callGuid As Guid, ByVal SendingBuddyGuid As Guid, ByVal propertyName As CallLogEventArgs.PropertyType, ByVal propertyValue As String)
    OnCallLogEntry(New XScreen.Core.CallLogEventArgs(callGuid, SendingBuddyGuid, propertyName, propertyValue))
  End Sub

  ''' <summary>
  ''' Sets the call's public instance property whose name equals the enum text of e.PropertyName.
  ''' The value is passed unconverted, so that property must accept a String. An unknown line or
  ''' unmatched name changes nothing, and a matched property raises one change notification.
  ''' </summary>
  Public Sub OnClientLinePhoneCallPropertyChanged(ByVal lineGuid As Guid, ByVal e As CallLogEventArgs)
    Dim l As VirtualLine = Nothing
    If _Lines.TryGetValue(lineGuid, l) Then
      Dim pi() As Reflection.PropertyInfo = l.PhonecallSession.Phonecall.GetType().GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
      For Each p As Reflection.PropertyInfo In pi
        If p.Name = e.PropertyName.ToString Then
          p.SetValue(l.PhonecallSession.Phonecall, e.PropertyValue, Nothing)
          l.PhonecallSession.Phonecall.OnPropertyChanged(e)
          Exit For
        End If
      Next
    End If
  End Sub

  Public Overrides ReadOnly Property SoloGroup() As String
    Get
      Return CoreDataProvider.DataGroup
    End Get
  End Property

  Public Overrides ReadOnly Property DemoMode() As Boolean
    Get
      Return Globals.Demo
    End Get
  End Property

  ''' <summary>
  ''' A change to the call-provider directory is pushed to all buddies before the general directory
  ''' notification.
  ''' </summary>
  Public Overrides Sub DirectoryEntryChanged(ByVal e As DirectoryEntryEventArgs)
    If e.Directory = DirectoryEntryEventArgs.DirectoryType.CallProvider Then
      SendCallProviderDirectoryToBuddies()
    End If
    OnDirectoryEntry(e)
  End Sub

  ''' <summary>
  ''' The sender must be an AudioMOH, or DirectCast throws.
  ''' </summary>
  Protected Sub OnMOHAnomalyNotification(ByVal sender As Object, ByVal e As EventArgs)
    RaiseEvent MOHAnomalyNotification(DirectCast(sender, AudioMOH).LastError)
  End Sub

#Region "Recordings"
  ''' <summary>
  ''' The cutoff is seven days before now; run at noon, it purges recordings made before noon a week
  ''' earlier. The "&lt;RecordingGuid&gt;.pcm" files in the audio folder are deleted first, and the
  ''' database rows afterwards.
  ''' </summary>
  Public Overrides Sub PurgeAudioRecordings()
    Log.General.WriteLine(String.Format("Purging audio recordings ..."))
    Dim dt As DataTable = Recording.GetRecordingGuidsByRecordingTime(Now.AddDays(-7))
    Dim fileName As String
    If dt.Rows.Count > 0 Then
      For Each row As DataRow In dt.Rows
        fileName = System.IO.Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", row("RecordingGuid")))
        System.IO.File.Delete(fileName)
      Next
    End If
    Recording.DeleteRecordingsByDate(Now.AddDays(-7))
  End Sub
#End Region

#Region "Call Provider Directory"
  ''' <summary>
  ''' The base directory is empty; the buddy directory senders publish whatever an override returns
  ''' here.
  ''' </summary>
  Public Overrides Function CallProviderDirectoryEntries() As List(Of CallProviderAddressBookEntry)
    Return New List(Of CallProviderAddressBookEntry)
  End Function

  Public Overrides Function CallProviderDirectoryName() As String
    Return String.Empty
  End Function

  ''' <summary>
  ''' No-op in the base class, as are the delete and update members below.
  ''' </summary>
  Public Overrides Sub AddCallProviderDirectoryEntry(ByVal toAdd As CallProviderAddressBookEntry)
  End Sub

  Public Overrides Sub DeleteCallProviderDirectoryEntry(ByVal toDelete As Integer)
  End Sub

  Public Overrides Sub UpdateCallProviderDirectoryEntry(ByVal toUpdate As CallProviderAddressBookEntry)
  End Sub

  ''' <summary>
  ''' Returns an empty array in the base class.
  ''' </summary>
  Public Overrides Function CallProviderLevels() As String()
    Return New String() {}
  End Function
#End Region
End Class
