' Connects to a VX call-handling system and presents its studio lines and hybrids as the
' application's virtual lines and devices. The constructor reads ini settings, connects, switches
' the system to talent mode, then has the user pick a studio and a show; each pick is signalled
' through an AutoResetEvent the constructor waits on. CreateProviders wraps each VX line in a
' VirtualLine. After that, each LineState event from the studio updates the VxLine model, and
' ProcessLineState maps the new state onto line state, phonecall sessions and device membership
' while holding a lock on the studio service. Call actions (answer, dial, hold, transfer, drop,
' lock) go by one of three routes: a connected vSet client, a buddy's own softphone studio
' connection kept in _VoipPhones under "SoftPhone <ip>", or the master studio service.
Imports System.Threading
Imports VelroTo.Common.Log
Imports VelroTo.Common.Settings
Imports VelroTo.VX
Imports XScreen.Core
Imports XScreen.Core.Data
Imports XScreen.Core.Globals
Imports XScreen.Core.SplashScreen
Imports XScreen.Core.VirtualDevice
Imports XScreen.Core.VirtualLine
Imports XScreen.Core.CallLogEventArgs
Imports VelroTo.Common
Imports Guid = System.Guid

Public Class CallProviderVx : Inherits CallProviderServer

#Region "Declarations"

    ''' <summary>
    ''' Connection to the VX, built in the constructor from the [xscreen] address, user and password
    ''' settings. Close disposes it and sets it to Nothing.
    ''' </summary>
    Private WithEvents _Vx As Vx
    ''' <summary>
    ''' Signalled by SelectVxStudio and SelectVxShow once a choice is settled. It is an auto-reset
    ''' event, so the constructor's second WaitOne needs a second Set from SelectVxShow. The methods
    ''' run on the same thread and set it before returning, so the waits do not block on those
    ''' paths.
    ''' </summary>
    Private _Attached As New System.Threading.AutoResetEvent(False)
    ''' <summary>
    ''' Result of the last selection dialog: False when the user cancelled it. The constructor turns
    ''' False into OperationCanceledException.
    ''' </summary>
    Private _AttachSuccess As Boolean
    Private _Owner As Form
    Private WithEvents _VxStudio As VxService
    ''' <summary>
    ''' Key of the chosen show in the studio's show table. ConnectToShow receives it.
    ''' </summary>
    Private _VxShow As Integer
    ''' <summary>
    ''' Always "iQ" or "VX" after the constructor, and it is used in progress and error texts.
    ''' </summary>
    Private _CallProvider As String
    Private _SelectedShow As String
    ''' <summary>
    ''' Stays False until the last step of the constructor. While False, ProcessLineState skips
    ''' OnSwitchCallDetails and the repair of linked vSet calls that no device holds.
    ''' </summary>
    Private _allowVsetControl As Boolean
    ''' <summary>
    ''' Master softphone. It is created only when softphoneenabled is true, so code that reads it
    ''' outside the softphone paths must allow for Nothing.
    ''' </summary>
    Private _AudioDeviceVxHandset As AudioDeviceVxHandset
    ''' <summary>
    ''' Most calls a hybrid device may hold, passed to InitServerDevice for each hybrid. The master
    ''' device is created with a limit of 1.
    ''' </summary>
    Private Const MAX_DEVICE_CALLS As Integer = 4

    ''' <summary>Collection byname</summary>
    Private _VoipPhones As New Dictionary(Of String, BuddyVoipPhone)

    ''' <summary>
    ''' Created only in InitServerDevices when the master handset type is VSet. Every vSet command
    ''' path dereferences it, so those paths assume that setup ran.
    ''' </summary>
    Private vSetHook As vSetListener

#End Region

#Region "Properties"


    Private Property Message As System.Text.StringBuilder
    Protected Property ActiveColours As List(Of System.Drawing.Color)
    ''' <summary>
    ''' Read from the [buddy] deviceprefix setting, with "?" as the default, and passed to each
    ''' server device.
    ''' </summary>
    Protected Property DevicePrefix As String

    Public ReadOnly Property VxStudio As VxService
        Get
            Return _VxStudio
        End Get
    End Property

    ''' <summary>
    ''' Set only by SelectVxShow when a show is picked, and otherwise Nothing.
    ''' ProviderSpecificParameter shows it after the studio description.
    ''' </summary>
    Public ReadOnly Property SelectedShow As String
        Get
            Return _SelectedShow
        End Get
    End Property

    Public ReadOnly Property Vx As Vx
        Get
            Return _Vx
        End Get
    End Property

    Public ReadOnly Property CallProvider As String
        Get
            Return _CallProvider
        End Get
    End Property

    Public Overrides Function ScreenButtonVisible() As Boolean
        Return True
    End Function

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Builds a connected provider or throws. A missing or non-IP address and a failed studio or
    ''' show selection raise ApplicationException, a failed connection raises CallProviderException,
    ''' and a cancelled dialog raises OperationCanceledException. The steps run in order: connect,
    ''' talent mode, studio, show, talent/producer mode, then the optional master handset.
    ''' </summary>
    Public Sub New(ByVal owner As Form, ByVal dialResult As DialResultDelegate)

        MyBase.New(dialResult)

        ' These ini settings can be empty
        DevicePrefix = IniFile.GetIniSetting(SettingsInifile, "buddy", "deviceprefix", "?")

        ' Hybrid colours are chosen by hybrid number Mod 4 in InitServerDevices: hybrid 1 gets
        ' ForestGreen, hybrid 3 gets DarkOrange and hybrid 4 wraps to Wheat.
        ActiveColours = New List(Of System.Drawing.Color)
        ActiveColours.Add(System.Drawing.Color.Wheat)
        ActiveColours.Add(System.Drawing.Color.ForestGreen)
        ActiveColours.Add(System.Drawing.Color.IndianRed)
        ActiveColours.Add(System.Drawing.Color.DarkOrange)
        ActiveColours.Add(System.Drawing.Color.ForestGreen)

        _Owner = owner

        ' A setting of "iq" in any letter case becomes "iQ". Anything else becomes "VX", including
        ' the default and an empty value.
        _CallProvider = IniFile.GetIniSetting(SettingsInifile, "xscreen", "callprovider", "vx")
        If _CallProvider.ToLower = "iq" Then
            _CallProvider = "iQ"
        Else
            _CallProvider = "VX"
        End If

        If Not IsBuddy Then
            SetProgress(String.Format("Connecting to {0}", Core.Globals.CallProviderName.ToUpper))
        End If

        ' The address must be an IP literal: a host name fails TryParse and raises the second
        ' exception.
        Dim address = IniFile.GetIniSetting(SettingsInifile, "xscreen", "address", "")
        If address = "" Then
            Throw New ApplicationException(String.Format("The address of the {0} must be specified in {1} - [{2}] address=?", _CallProvider, SettingsInifile, _CallProvider.ToLower))
        End If

        Dim vxIp As Net.IPAddress = Nothing
        If Not Net.IPAddress.TryParse(address, vxIp) Then
            Throw New ApplicationException(String.Format("The {0} IP address could not be parsed", _CallProvider))
        End If

        ' Any failure inside this block is replaced by CallProviderException, including the
        ' not-connected ApplicationException thrown here. The original exception text is dropped,
        ' and _Vx is reset so that Close does not dispose a half-built connection.
        Try
            _Vx = New Vx(vxIp, IniFile.GetIniSetting(SettingsInifile, "xscreen", "user", "user"), IniFile.GetIniSetting(SettingsInifile, "xscreen", "password", ""))
            If Not _Vx.Connected Then
                Throw New ApplicationException(String.Format("Failed to attach to {0}", _CallProvider))
            End If
        Catch ex As Exception
            _Vx = Nothing
            Throw New CallProviderException(String.Format(My.Resources.XScreenCallProvConnFailMessage, _CallProvider.ToUpper, address))
        End Try

        ' Sent before the studio is chosen, as a raw command on the connection.
        SetModeToTalent()
        SelectVxStudio()
        ' The first wait pairs with the Set in SelectVxStudio. A cancelled dialog still signals,
        ' with _AttachSuccess False, so cancellation surfaces here and not as a hang.
        If _Attached.WaitOne = False Then
            Throw New ApplicationException("Failed to attach to VX studio")
        End If
        If _AttachSuccess = False Then
            Throw New OperationCanceledException
        End If
        ' The show step runs only when a studio service was built. With no studio, the constructor
        ' goes straight to the talent/producer choice.
        If _VxStudio Is Nothing = False Then

            SelectVxShow()
            If _Attached.WaitOne = False Then
                Throw New ApplicationException("Failed to attach to VX studio")
            End If
            If _AttachSuccess = False Then
                Throw New OperationCanceledException
            End If
        End If

        ' A False result from the base class's mode choice ends construction the same way a
        ' cancelled dialog does.
        If SelectTalentOrProducerMode(Core.My.Resources.Resources.IQIcon) = False Then
            Throw New OperationCanceledException
        End If

        ' The master handset is set up only with a full licence or when the provider is VX-based.
        ' If both softphoneenabled and vsetenabled are true, the softphone wins because it is
        ' tested first.
        If Not Licensing.Lite OrElse XScreen.Core.Globals.VxBasedCallProvider Then

            If IniFile.GetIniSetting(SettingsInifile, "xscreen", "softphoneenabled", "false").ToLower = "true" Then

                Log.General.WriteLine("Setting VXStudio Enabled MasterHandset as type of Softphone")
                InitVoipPhoneMaster()

            ElseIf IniFile.GetIniSetting(SettingsInifile, "xscreen", "vsetenabled", "false").ToLower = "true" Then

                Log.General.WriteLine("Setting VXStudio Enabled MasterHandset as type of VSet")
                ' Only flags the handset type here. InitServerDevices later reads these flags to
                ' create the vSet listener and the master device.
                _VxStudio.MasterHandsetEnabled = True
                _VxStudio.MasterHandsetType = MasterHandsetType.VSet

            End If

        End If


        ' Enabled last, so that line processing during setup does not raise call-switch details.
        _allowVsetControl = True

    End Sub

    ''' <summary>
    ''' Builds the master softphone on the line id "SoftPhone &lt;local ip&gt;" (the same scheme
    ''' buddies use) and marks the studio's master handset as a softphone. It returns True, or
    ''' throws ApplicationException that carries only the inner message, which makes the constructor
    ''' fail.
    ''' </summary>
    Private Function InitVoipPhoneMaster() As Boolean

        Try
            Log.General.WriteLine("Adding master VoIP softphone")
            Dim masterHandsetLineId As String = String.Format("SoftPhone {0}", Core.Globals.LocalIp)
            _AudioDeviceVxHandset = New AudioDeviceVxHandset(_Vx, masterHandsetLineId, Nothing)
            ' The handset is bound to the underlying studio object of the selected service, with
            ' no virtual device. InitServerDevices later wraps its audio device as the master
            ' device.
            _AudioDeviceVxHandset.SetDevice(_VxStudio.VxStudio, Nothing)
            _VxStudio.MasterHandsetEnabled = True
            _VxStudio.MasterHandsetType = MasterHandsetType.Softphone

            Return True

        Catch ex As Exception
            Throw New ApplicationException(String.Format("Failed to attached Vx Voip phone - {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Gives a buddy client its own studio connection and softphone handset, then files them in
    ''' _VoipPhones under "SoftPhone &lt;client ip&gt;". Any failure, including a duplicate key from
    ''' a second buddy on the same IP, is rethrown as ApplicationException.
    ''' </summary>
    Private Function InitVoipPhoneBuddy(ByVal device As VirtualDevice, ByVal client As CallProviderClientProxy) As Boolean

        Try
            Log.General.WriteLine("Adding buddy VoIP softphone for client {0}", client.BinaryClient.RemoteEndPoint.Address.ToString)

            Dim clientGuid As Guid = Guid.NewGuid
            Dim softPhoneLineId As String = String.Format("SoftPhone {0}", client.BinaryClient.RemoteEndPoint.Address.ToString)
            ' A separate connection to the same studio id, under the buddy's own line id with a
            ' 3-second timeout. Commands sent through it act for that buddy's handset, not the
            ' master. ServerLineStart is copied so that line numbers match the master's view.
            Dim buddyStudio = New VelroTo.VX.VxStudio(_Vx.VxIpAddress, _Vx.VxUser, _Vx.VxPassword, _VxStudio.VxStudio.StudioID, softPhoneLineId, TimeSpan.FromSeconds(3))
            buddyStudio.ServerLineStart = _VxStudio.VxStudio.ServerLineStart

            ' The handset keeps the client proxy, unlike the master handset which has none.
            Dim audioDevice = New AudioDeviceVxHandset(_Vx, softPhoneLineId, client)
            audioDevice.SetDevice(buddyStudio, device)

            ' Create the buddy voip phone
            Dim voipClient = New BuddyVoipPhone(buddyStudio, audioDevice)
            ' Device is the object that FindVoipByDevice compares by reference. BuddyHandsetIp is
            ' the IP used both as the dictionary key suffix and as the TakeLine target.
            voipClient.Device = device
            voipClient.BuddyHandsetIp = client.BinaryClient.RemoteEndPoint.Address.ToString
            voipClient.Client = client

            ' Add to client collection
            _VoipPhones.Add(softPhoneLineId, voipClient)

            Return True

        Catch ex As Exception
            Throw New ApplicationException(String.Format("Failed to add buddy Vx Voip phone - {0}", ex.Message))
        End Try

    End Function

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Formats as "&lt;studio description&gt; / &lt;show&gt;". The show part is empty when no show
    ''' was chosen.
    ''' </summary>
    Public Overrides ReadOnly Property ProviderSpecificParameter As String
        Get
            Return String.Format("{0} / {1}", Vx.Studio.StudioDescription, _SelectedShow)
        End Get
    End Property

    ''' <summary>
    ''' Tears down in dependency order: base provider first, then the master softphone, then each
    ''' buddy's handset and studio, and the VX connection last. Fields are set to Nothing after
    ''' disposal, so a repeated Close skips what is already gone.
    ''' </summary>
    Public Overrides Sub Close()

        MyBase.Close()

        Log.General.WriteLine("Disposing the master VoIP softphone")
        If _AudioDeviceVxHandset IsNot Nothing Then
            _AudioDeviceVxHandset.Dispose()
            _AudioDeviceVxHandset = Nothing
        End If

        ' Each buddy phone loses both its handset and its studio connection here.
        ' RemoveBuddyVoipPhone does the same for a single buddy when it disconnects.
        If _VoipPhones IsNot Nothing Then
            For Each audioDevice As BuddyVoipPhone In _VoipPhones.Values
                audioDevice.VxHandset.Dispose()
                audioDevice.VxHandset = Nothing
                audioDevice.VxStudio.Dispose()
                audioDevice.VxStudio = Nothing
            Next
            ' Emptied, as the provider is closed again after its disposal.
            _VoipPhones.Clear()
        End If

        ' Disposed after the buddy studios, which were built from this connection's address and
        ' credentials.
        If _Vx IsNot Nothing Then
            _Vx.Dispose()
            _Vx = Nothing
        End If

    End Sub

#End Region

#Region "Lines"

    ''' <summary>
    ''' Registers the studio under the key "vx", which AddLine and session creation look up, then
    ''' adds lines up to the licence limit. _Providers.Add throws if "vx" is already present, so
    ''' ClearProviders must run before a second call.
    ''' </summary>
    Public Overrides Sub CreateProviders()

        SetProgress(String.Format("Adding {0} lines", _CallProvider))

        ' _Vx.Studio is the service that SelectVxStudio assigned, so this requires a studio to
        ' have been selected.
        _Providers.Add("vx", _Vx.Studio)

        ' Lines
        For Each line In _Vx.Studio.AvailableLines
            ' The licence cap counts lines already added. With MaxLines 4 and six available lines,
            ' only the first four are wrapped and processed.
            If Licensing.MaxLines > _Lines.Count Then
                AddLine(line)
                ProcessLineState(line)
            End If
        Next

        ' Reports the studio's full available-line count, not the number wrapped. In the example
        ' above it reports 6.
        OnLinesAdded(_Vx.Studio.AvailableLines.Count)

    End Sub

    ''' <summary>
    ''' Wraps one VX line in a VirtualLine, links the two both ways and hooks the line's events.
    ''' Without a "vx" provider it does nothing at all.
    ''' </summary>
    Private Sub AddLine(ByVal vxLine As VxLine)

        Dim provider As Service = Nothing
        ' The VirtualLine takes the provider's profile name, the VX line number and name, the
        ' local IP and the priority flag. Its availability comes from whether the VX reports the
        ' line as LineUnavailable.
        If _Providers.TryGetValue("vx", provider) Then
            Dim line = New VirtualLine(provider.ProfileName,
                                       vxLine.LineNumber,
                                       vxLine.Name,
                                       "",
                                       0,
                                       Core.Globals.LocalIp,
                                       0,
                                       10,
                                       New Dictionary(Of String, String),
                                       vxLine.IsPriority,
                                       vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.LineUnavailable)

            ' ProcessLineState and the event handler reach the VirtualLine only through this
            ' back-reference.
            vxLine.Line = line

            ' A line whose initial state is CallDropped starts out refusing calls. Later LineState
            ' events reset AcceptCalls from the busy flag.
            line.AcceptCalls = vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.CallDropped

            line.UpdateProviderStatus(Service.SipStatus.Ready, "")

            ' _Lines is keyed by the line's GUID. HoldLine, UnHold and Transfer index it directly
            ' and throw on an unknown GUID.
            _Lines.Add(line.GUID, line)

            AddHandler line.SessionRemoving, AddressOf Line_SessionRemoving
            AddHandler line.PhoneCallPropertyChanged, AddressOf Line_PhonecallPropertyChanged
            AddHandler line.SetDialingCli, AddressOf Line_SetDialingCli

            OnLineAdded(New LineEventArgs(line, Nothing))

        End If

    End Sub

    ''' <summary>
    ''' Sends a Remove entry to the call log for the call being taken off the line, stamped with
    ''' this client's GUID. A line without a session sends nothing.
    ''' </summary>
    Private Sub Line_SessionRemoving(ByVal sender As Object, ByVal e As EventArgs)

        Dim line = DirectCast(sender, VirtualLine)
        If line.HasSession = False Then
            Return
        End If
        OnCallLogEntry(New CallLogEventArgs(line.PhonecallSession.Phonecall.DbCallGuid, Globals.ClientGuid, CallLogEventArgs.Change.Remove))

    End Sub

    ''' <summary>
    ''' Copies a CLI set on the virtual line onto the matching VX line. The Lines indexer throws if
    ''' the studio has no line with that number.
    ''' </summary>
    Private Sub Line_SetDialingCli(sender As Object, e As SetDialingCliEventArgs)

        Dim line As Core.VirtualLine = sender
        Dim vxLine = _Vx.Studio.Lines(line.LineNumber)
        vxLine.CLI = e.Cli

    End Sub

    ''' <summary>
    ''' Applies call property changes to the VX. A Screened change takes an in-use line off air to
    ''' hold, and a Name change becomes the line comment.
    ''' </summary>
    Private Sub Line_PhonecallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs)

        ' ProcessLineState raises its own Screened changes with Guid.Empty. Ignoring that GUID
        ' keeps its updates from coming back as hold commands.
        If e.SendingGuid = Guid.Empty Then
            Exit Sub
        End If
        Dim line = DirectCast(sender, VirtualLine)
        If line.HasSession = False Then
            Return
        End If

        Select Case e.PropertyName
            ' A call marked screened while InUse (on air) is put on hold through the master
            ' studio.
            Case CallLogEventArgs.PropertyType.Screened
                If line.State = VirtualLine.LineState.InUse Then
                    HoldLine(line)
                End If

            Case CallLogEventArgs.PropertyType.Name
                ChangeLineComment(line, e.PropertyValue.ToString)

        End Select

    End Sub

    ''' <summary>
    ''' Detaches the handlers AddLine attached before clearing the lines, so discarded lines stop
    ''' calling back into this provider. It then empties the provider table and raises the cleared
    ''' event.
    ''' </summary>
    Public Overrides Sub ClearProviders()

        For Each line In _Lines.Values
            RemoveHandler line.SessionRemoving, AddressOf Line_SessionRemoving
            RemoveHandler line.PhoneCallPropertyChanged, AddressOf Line_PhonecallPropertyChanged
            RemoveHandler line.SetDialingCli, AddressOf Line_SetDialingCli
        Next

        _Lines.Clear()

        If _Providers IsNot Nothing Then
            For Each provider In _Providers.Values
            Next
            _Providers.Clear()
        End If

        OnLinesCleared()

    End Sub

#End Region

#Region "Devices"

    ''' <summary>
    ''' Registers a buddy's vSet device on the server, gives it the next free device number, tells
    ''' the vSet listener about its IP and forwards its events. Drop, lock and conference-mode
    ''' events are handled here, and the rest go to the client proxy.
    ''' </summary>
    Public Overrides Sub AddBuddyVSetDevice(ByVal client As CallProviderClientProxy, ByVal device As VirtualDevice, ByVal showOnMaster As Boolean)

        Dim deviceNumber As Integer

        ' Numbers start at 1 and follow the current count, skipping a number still in use, so
        ' index 0 stays with the master device. The lock keeps two buddies from getting the same number.
        SyncLock _DevicesByIndex
            ' For example, with numbers 0 and 3 in use the count is 2, so 3 is tried, found taken,
            ' and 4 is assigned.
            deviceNumber = _DevicesByIndex.Count + 1
            Do While _DevicesByIndex.ContainsKey(deviceNumber)
                deviceNumber += 1
            Loop
            _Devices.Add(device.GUID, device)
            _DevicesByIndex.Add(deviceNumber, device)
            device.DeviceNumber = deviceNumber
        End SyncLock

        ' The device IP is added to the listener's configured clients so that its connect and
        ' disconnect reach VSetConnected and VSetDisconnected. This relies on InitServerDevices
        ' having created vSetHook.
        vSetHook.AddClientToListOfConfigured(Guid.NewGuid.ToString(), device.DeviceIPAddress, "??")

        device.LocalDevice = showOnMaster
        device.DialResultHandler = DialResult
        device.CallProvider = Me
        ' These handlers pass the device's requests and state changes back to the buddy's proxy,
        ' which relays them to the remote client.
        AddHandler device.DeviceConnectionStateChanged, AddressOf client.OnDeviceConnectionStateChanged
        AddHandler device.SessionAdded, AddressOf client.OnDeviceSessionAdded
        AddHandler device.SessionRemoved, AddressOf client.OnDeviceSessionRemoved
        AddHandler device.DialLine, AddressOf client.ClientDeviceDialLine
        AddHandler device.UnHold, AddressOf client.ClientDeviceUnHold
        AddHandler device.Answer, AddressOf client.ClientDeviceAnswer
        AddHandler device.AnswerNext, AddressOf client.ClientDeviceAnswerNext
        AddHandler device.TransferFromDevice, AddressOf client.ClientDeviceTransferFromDevice
        AddHandler device.TransferFromLine, AddressOf client.ClientDeviceTransferFromLine
        ' Drop and lock go through this provider's own handlers, which choose the vSet, buddy
        ' softphone or master route.
        AddHandler device.DropCall, AddressOf DropCall
        AddHandler device.LockCall, AddressOf LockCall
        AddHandler device.ReinviteCall, AddressOf client.ClientDeviceReinviteCall
        AddHandler device.ConferenceModeChanged, AddressOf OnConferenceModeChanged

        ' The master is told about the device only when it is to be shown there. Otherwise it
        ' stays in _Devices and _DevicesByIndex without an added event.
        If showOnMaster Then
            OnDeviceAdded(New DeviceEventArgs(device, Nothing, True))
        End If

    End Sub

    ''' <summary>
    ''' Creates the server's own devices: an optional master at index 0 that takes one call, then
    ''' one device per VX hybrid numbered from 1, each able to take MAX_DEVICE_CALLS.
    ''' </summary>
    Public Overrides Sub InitServerDevices()

        ' Init VXStudio Enabled MasterHandset
        If _VxStudio.MasterHandsetEnabled Then

            ' The type was fixed in the constructor. The softphone case needs
            ' _AudioDeviceVxHandset, which only the softphone branch there creates.
            Select Case _VxStudio.MasterHandsetType

                Case MasterHandsetType.Softphone

                    ' Make device to represent the VXStudio enabled masterhandset but uses VOIP softphone instead of hardware phone
                    InitServerDevice(0, Drawing.Color.Aqua, 1, DevicePrefix, "VOIPMASTER", _AudioDeviceVxHandset.VoipPhone.AudioDevice, XScreen.Core.VirtualDevice.DeviceTypes.Phone)


                ' The vSet master creates the listener, registers the configured vSet IP against
                ' the local IP, and hooks connect and disconnect so that the master device's
                ' connected state follows the handset.
                Case MasterHandsetType.VSet

                    ' Enabled
                    vSetHook = New vSetListener()
                    ' The default here is the literal text "null", and that value is stored as the
                    ' device IP.
                    Dim vSetIpAddress As String = IniFile.GetIniSetting(Core.Globals.SettingsInifile, "Vset", "ipaddress", "null")
                    vSetHook.AddClientToListOfConfigured(Guid.NewGuid.ToString(), vSetIpAddress, Core.Globals.LocalIp.ToString)
                    AddHandler vSetHook.OnClientConnected, AddressOf VSetConnected
                    AddHandler vSetHook.OnClientDisconnected, AddressOf VSetDisconnected
                    ' The returned master device receives the vSet IP, which the connect handlers
                    ' and vSet command paths use to find it.
                    InitServerDevice(0, Drawing.Color.Aqua, 1, DevicePrefix, "VSET MASTER", XScreen.Core.VirtualDevice.DeviceTypes.VSet).DeviceIPAddress = vSetIpAddress

            End Select

        End If

        ' Hybrids
        For i = 1 To _Vx.Hybrids
            ' Colour is chosen by i Mod 4: with three hybrids, the colours are ForestGreen,
            ' IndianRed and DarkOrange.
            InitServerDevice(i, ActiveColours(i Mod 4), MAX_DEVICE_CALLS, DevicePrefix, String.Format("Hybrid {0}", i), XScreen.Core.VirtualDevice.DeviceTypes.Hybrid)
        Next

    End Sub

    ''' <summary>
    ''' Marks connected every device whose name starts with "vset" (in any case) and whose IP
    ''' matches the client. The master device, named "VSET MASTER", passes the name test.
    ''' </summary>
    Public Sub VSetConnected(ByRef client As vSetClient)

        For Each device In _Devices.Values
            If device.DeviceName.ToLower.StartsWith("vset") AndAlso client.IPAddressOfDevice = device.DeviceIPAddress Then
                device.IsConnected(True)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirror of VSetConnected: the same name and IP test marks matching devices disconnected.
    ''' </summary>
    Public Sub VSetDisconnected(ByRef client As vSetClient)

        For Each device In _Devices.Values
            If device.DeviceName.ToLower.StartsWith("vset") AndAlso client.IPAddressOfDevice = device.DeviceIPAddress Then
                device.IsConnected(False)
            End If
        Next

    End Sub

#End Region

#Region "Calls"

    Public Overrides Sub MakeDemoCall(ByVal number As String)

    End Sub

    ''' <summary>
    ''' Locks or unlocks the line of the given session on each device that holds it. vSet devices
    ''' get a toggle command. Other devices send True to the master studio unless the line is
    ''' already Locked, in which case they send False.
    ''' </summary>
    Public Overrides Sub LockCall(ByVal phoneCallSessionGuid As Guid)

        For Each dvc In _Devices.Values
            If dvc.HasSession(phoneCallSessionGuid) Then
                Dim line = FindLine(phoneCallSessionGuid)
                If dvc.IsVSet Then
                    vSetHook.ConnectedClient(dvc.DeviceIPAddress).LineCommand(LineCommandType.OnToggleLock, line)
                Else
                    ' The target state comes from the virtual line's current state. A line shown
                    ' as OnHold is therefore locked, and one shown as Locked is unlocked.
                    _VxStudio.LockLine(line.LineNumber, line.State <> XScreen.Core.VirtualLine.LineState.Locked)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Drops a call by its line number through one of three routes: the owning buddy's own studio,
    ''' the device's vSet client, or the master studio. It returns True whenever the call's line is
    ''' found, even if no device holds it, and False otherwise.
    ''' </summary>
    Protected Overrides Function DropInternal(ByVal phonecall As PhonecallSession) As Boolean

        Dim dvc = FindDevice(phonecall)
        Dim line = FindLine(phonecall)
        If line Is Nothing = False Then

            Dim vxHandsetClient = FindVoipByDevice(dvc)
            ' The buddy route applies only to a device in handset mode whose BuddyHandsetIp is not
            ' the local address object. Afterwards the buddy phone's current line is cleared.
            If vxHandsetClient IsNot Nothing AndAlso dvc.Handset AndAlso vxHandsetClient.BuddyHandsetIp IsNot Globals.LocalIp Then
                _VoipPhones("SoftPhone " & vxHandsetClient.BuddyHandsetIp).VxHandset.VxStudio.DropLine(line.LineNumber)
                RemoveCallFromVxVoipDevice(line.PhonecallSession)
            ElseIf dvc IsNot Nothing AndAlso dvc.IsVSet() Then
                vSetHook.ConnectedClient(dvc.DeviceIPAddress).LineCommand(LineCommandType.OnDrop, line)
            Else
                _VxStudio.DropLine(line.LineNumber)
            End If

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Puts a line on hold through the device holding its call, passing the call's screened flag.
    ''' If no device holds the call, nothing is sent.
    ''' </summary>
    Public Overrides Sub HoldLine(ByVal lineGuid As System.Guid)

        Dim line = _Lines(lineGuid)
        Dim dvc = FindDevice(line.PhonecallSession)
        If dvc IsNot Nothing Then
            If dvc.IsVSet Then
                vSetHook.ConnectedClient(dvc.DeviceIPAddress).LineCommand(LineCommandType.OnHold, line)
            Else
                Dim vxHandsetClient = FindVoipByDevice(dvc)
                ' A buddy softphone holds through its own studio connection and then forgets the
                ' line as its current call. Other devices hold through the master studio.
                If vxHandsetClient IsNot Nothing AndAlso dvc.Handset AndAlso vxHandsetClient.BuddyHandsetIp IsNot Globals.LocalIp Then
                    _VoipPhones("SoftPhone " & vxHandsetClient.BuddyHandsetIp).VxHandset.VxStudio.HoldLine(line.LineNumber, line.PhonecallSession.Phonecall.Screened)
                    RemoveCallFromVxVoipDevice(line.PhonecallSession)
                Else
                    _VxStudio.HoldLine(line.LineNumber, line.PhonecallSession.Phonecall.Screened)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks the master studio to take the next call.
    ''' </summary>
    Public Sub TakeNext()
        _VxStudio.TakeNext()
    End Sub

    ''' <summary>
    ''' Used when a call is marked screened while on air. It always holds through the master studio
    ''' and then clears the call from whichever softphone had it as its current line.
    ''' </summary>
    Public Overloads Sub HoldLine(ByVal line As VirtualLine)

        _VxStudio.HoldLine(line.LineNumber, line.PhonecallSession.Phonecall.Screened)
        RemoveCallFromVxVoipDevice(line.PhonecallSession)

    End Sub

    Private Sub ChangeLineComment(ByVal line As VirtualLine, ByVal comment As String)

        ' Locked as ProcessLineState is, which takes a buddy softphone's call off its device and back.
        SyncLock _VxStudio
            Dim dvc = FindDevice(line.PhonecallSession)
            ' No comment is sent for a call that no device holds. A buddy handset sets the comment
            ' through its own studio, and everything else goes through the master.
            If dvc IsNot Nothing Then
                Dim vxHandsetClient = FindVoipByDevice(dvc)
                If vxHandsetClient IsNot Nothing AndAlso dvc.Handset AndAlso vxHandsetClient.BuddyHandsetIp IsNot Globals.LocalIp Then
                    _VoipPhones("SoftPhone " & vxHandsetClient.BuddyHandsetIp).VxHandset.VxStudio.SetLineComment(line.LineNumber, comment)
                Else
                    _VxStudio.CommentLine(line.LineNumber, comment)
                End If
            End If
        End SyncLock

    End Sub

#Region "Conferencing"

    ''' <summary>
    ''' Does nothing unless the device is in conference mode. Callers lock with True before taking,
    ''' answering or dialling, and unlock with False after. If the action throws, the unlock call is
    ''' never made. Each session must be a PhonecallSessionVx, or the cast throws. The sessions are
    ''' copied first, as a VX event can add one to the device meanwhile.
    ''' </summary>
    Private Sub LockConferenceDeviceLines(ByVal device As VirtualDevice, ByVal lockState As Boolean)

        If device.ConferenceMode = False Then
            Exit Sub
        End If

        ' A vSet gets a lock or unlock command per session, carrying the VirtualLine found by the
        ' session's line number.
        If device.IsVSet Then
            For Each pcs In device.PhonecallSessions.Values.ToArray()
                Dim vxCs As PhonecallSessionVx = pcs
                Dim cmdType = LineCommandType.OnUnLock

                If lockState Then
                    cmdType = LineCommandType.OnLock

                End If
                vSetHook.ConnectedClient(device.DeviceIPAddress).LineCommand(cmdType, GetLineByLineNumber(vxCs.LineNumber))

            Next
        Else
            ' A handset device locks through its buddy phone's studio. FindVoipByDevice must find
            ' a phone for that device.
            If device.Handset Then

                For Each pcs In device.PhonecallSessions.Values.ToArray()

                    Dim vxCs As PhonecallSessionVx = pcs
                    FindVoipByDevice(device).VxStudio.LockLine(vxCs.LineNumber, lockState)
                Next

            Else

                For Each pcs In device.PhonecallSessions.Values.ToArray()
                    Dim vxCs As PhonecallSessionVx = pcs
                    _VxStudio.LockLine(vxCs.LineNumber, lockState)
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Linear scan of _Lines for the first line with this number. It returns Nothing when none
    ''' matches.
    ''' </summary>
    Private Function GetLineByLineNumber(ByVal lineNumber As Integer) As VirtualLine

        Dim foundLine As VirtualLine = Nothing

        For Each line As VirtualLine In _Lines.Values
            If line.LineNumber = lineNumber Then
                foundLine = line
                Exit For
            End If
        Next

        Return foundLine

    End Function

#End Region

    ''' <summary>
    ''' Moves the call on the source line to the destination device. If the destination is a buddy
    ''' softphone, that buddy's studio takes the line to its handset IP. Otherwise the call is taken
    ''' off its current device and handed over through the vSet or the master studio. Conference
    ''' lines on the destination are locked around the move in both branches.
    ''' </summary>
    Public Overrides Sub Transfer(ByVal sourceLineGuid As Guid, ByVal destinationDeviceGuid As Guid, ByVal localAudioEndpoint As Net.IPEndPoint, mappedAudioEndpoint As Net.IPEndPoint)

        Dim vxDestDevice As VirtualDevice = Nothing
        Dim sourceVirtualDevice As VirtualDevice = Nothing
        Dim sourceLine = _Lines(sourceLineGuid)
        ' Both lookups find only buddy softphone devices. The source lookup matches the session
        ' through a phone's current line, and the destination lookup matches by device GUID.
        sourceVirtualDevice = FindVxVoipDevice(sourceLine.PhonecallSession)  ' @ Device
        vxDestDevice = FindVxVoipDeviceByGuid(destinationDeviceGuid) ' Target Device
        Dim vxVoipDevice As BuddyVoipPhone = Nothing

        If Not sourceVirtualDevice Is Nothing Then
            vxVoipDevice = FindVoipByDevice(sourceVirtualDevice)
        End If

        ' A destination phone replaces any source phone, so the softphone branch acts for the
        ' destination buddy.
        If Not vxDestDevice Is Nothing Then
            vxVoipDevice = FindVoipByDevice(vxDestDevice)
        End If


        If Not vxVoipDevice Is Nothing AndAlso Not vxDestDevice Is Nothing Then

            ' TryGetValue writes the studio's VxLine straight into the phone's CurrentVxLine
            ' field. The phone therefore records the transferred line as its current call before
            ' TakeLine is sent.
            If _Vx.Studio.Lines.TryGetValue(sourceLine.LineNumber, vxVoipDevice.CurrentVxLine) Then

                LockConferenceDeviceLines(vxDestDevice, True)
                vxVoipDevice.VxStudio.TakeLine(sourceLine.LineNumber, vxVoipDevice.BuddyHandsetIp)
                LockConferenceDeviceLines(vxDestDevice, False)

            Else
                Debugger.Break()
            End If


        Else

            ' deviceGuid exists in the server list of devices
            If _Devices.TryGetValue(destinationDeviceGuid, vxDestDevice) Then

                ' Mute conference devices
                LockConferenceDeviceLines(vxDestDevice, True)


                ' Look for an session.Line in the devices list of sessions to transfer
                For Each vDevice In _Devices.Values
                    ' The last device found holding a session with the source line number becomes
                    ' the source. The code after this loop expects at least one device to hold it.
                    For Each session In vDevice.PhonecallSessions.Values
                        If session.LineNumber = sourceLine.LineNumber Then
                            sourceVirtualDevice = vDevice
                        End If
                    Next
                Next

                sourceVirtualDevice.RemoveSession(sourceLine.PhonecallSession.GUID)
                ' A vSet source hands the line to the destination's owner index. A vSet
                ' destination is told to take the line itself. Both vSet paths then set the VX
                ' comment to the caller's name when there is a call.
                If sourceVirtualDevice.IsVSet Then
                    vSetHook.ConnectedClient(sourceVirtualDevice.DeviceIPAddress).LineCommand(LineCommandType.OnTakeLine, sourceLine, vxDestDevice.OwnerIndex.ToString)
                    If Not sourceLine.PhonecallSession.Phonecall Is Nothing Then
                        _VxStudio.CommentLine(sourceLine.LineNumber, sourceLine.PhonecallSession.Phonecall.Name)
                    End If
                Else
                    If vxDestDevice.IsVSet Then
                        vSetHook.ConnectedClient(vxDestDevice.DeviceIPAddress).LineCommand(LineCommandType.OnTakeLine, sourceLine)
                        If Not sourceLine.PhonecallSession.Phonecall Is Nothing Then
                            _VxStudio.CommentLine(sourceLine.LineNumber, sourceLine.PhonecallSession.Phonecall.Name)
                        End If
                    Else
                        ' With neither end a vSet, the master studio moves the line to the
                        ' destination's owner index, for example to hybrid 2.
                        _VxStudio.TakeLine(sourceLine.LineNumber, vxDestDevice.OwnerIndex)
                    End If
                End If

                ' Un mute conference devices
                LockConferenceDeviceLines(vxDestDevice, False)

            End If
        End If


    End Sub

    ''' <summary>
    ''' Takes a held line back to the given device. An unknown device GUID does nothing, and an
    ''' unknown line GUID throws from the _Lines indexer. Conference lines on the device are locked
    ''' around the take.
    ''' </summary>
    Public Overrides Sub UnHold(ByVal lineGuid As Guid, ByVal deviceGuid As Guid, ByVal localAudioEndpoint As Net.IPEndPoint, mappedAudioEndpoint As Net.IPEndPoint)

        Dim dvc As VirtualDevice = Nothing
        Dim line = _Lines(lineGuid)

        If _Devices.TryGetValue(deviceGuid, dvc) Then

            ' Mute conference devices
            LockConferenceDeviceLines(dvc, True)

            ' vSet devices resume with their own unhold command. A buddy softphone takes the line
            ' through its studio to its handset IP, and other devices take it through the master
            ' studio by owner index.
            If dvc.IsVSet Then

                vSetHook.ConnectedClient(dvc.DeviceIPAddress).LineCommand(LineCommandType.OnUnHold, line)

            Else

                Dim vxHandsetClient = FindVoipByDevice(dvc)
                If vxHandsetClient IsNot Nothing Then

                    ' As in Transfer, this records the studio line as the buddy phone's current
                    ' call before TakeLine.
                    If _Vx.Studio.Lines.TryGetValue(line.LineNumber, vxHandsetClient.CurrentVxLine) Then

                        vxHandsetClient.VxStudio.TakeLine(line.LineNumber, vxHandsetClient.BuddyHandsetIp)

                    Else

                        Debugger.Break()

                    End If

                Else
                    _VxStudio.TakeLine(line.LineNumber, dvc.OwnerIndex)

                End If

            End If

            ' Un mute conference devices
            LockConferenceDeviceLines(dvc, False)

        End If

    End Sub

    ''' <summary>
    ''' Answers by taking the line to the device, with the same routing as UnHold. A vSet gets the
    ''' unhold command and then the caller's name as the line comment. The caller supplies the line
    ''' and device.
    ''' </summary>
    Protected Overrides Sub AnswerInternal(ByVal line As VirtualLine, ByVal phonecallSession As PhonecallSession, ByVal device As VirtualDevice, ByVal localAudioEndpoint As Net.IPEndPoint, mappedAudioEndpoint As Net.IPEndPoint)

        ' Mute conference devices
        LockConferenceDeviceLines(device, True)

        If device.IsVSet Then

            vSetHook.ConnectedClient(device.DeviceIPAddress).LineCommand(LineCommandType.OnUnHold, line)

            If Not line.PhonecallSession.Phonecall Is Nothing Then
                _VxStudio.CommentLine(line.LineNumber, line.PhonecallSession.Phonecall.Name)
            End If

        Else

            ' Buddy softphone devices record the line as their current call and take it through
            ' their own studio. Other devices take it through the master studio to their owner
            ' index.
            Dim vxHandsetClient = FindVoipByDevice(device)
            If vxHandsetClient IsNot Nothing Then

                If _Vx.Studio.Lines.TryGetValue(line.LineNumber, vxHandsetClient.CurrentVxLine) Then

                    vxHandsetClient.VxStudio.TakeLine(line.LineNumber, vxHandsetClient.BuddyHandsetIp)

                Else

                    Debugger.Break()

                End If

            Else
                _VxStudio.TakeLine(line.LineNumber, device.OwnerIndex)
            End If

        End If

        ' Un mute conference devices
        LockConferenceDeviceLines(device, False)

    End Sub

    ''' <summary>
    ''' Dials a number on the line's VX counterpart, adding the outbound prefix when the number is
    ''' long enough. If the studio has no line with this number, nothing happens.
    ''' </summary>
    Protected Overrides Sub DialInternal(ByVal line As VirtualLine, ByVal device As VirtualDevice, ByVal number As String, ByVal localAudioEndpoint As Net.IPEndPoint, ByVal mappedAddress As Net.IPEndPoint, ByVal codec As PhoneBOX.Audio.CodecDefinition)

        Dim vxLine As VxLine = Nothing
        If _Vx.Studio.Lines.TryGetValue(line.LineNumber, vxLine) Then

            Dim dialPrefix As String
            Dim dialPrefixCharacterLength As Integer

            'Get various ini settings for dialling
            If Core.Globals.IsBuddy Then
                ' A buddy reads the prefix settings from the core's shared client data, and the
                ' server reads its local ini file. The length setting is converted to Integer, and
                ' its default of "0" gives 0.
                dialPrefix = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "outbounddialprefix", String.Empty).Trim
                dialPrefixCharacterLength = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "dialprefixcharlength", "0")
            Else
                dialPrefix = IniFile.GetIniSetting(SettingsInifile, "xscreen", "outbounddialprefix", String.Empty).Trim
                dialPrefixCharacterLength = IniFile.GetIniSetting(SettingsInifile, "xscreen", "dialprefixcharlength", "0")
            End If

            ' With prefix "9" and length 4, "1234" (4 characters) is dialled as-is, while
            ' "01234567" becomes "901234567". With the default length 0, only an empty or blank
            ' number loses the prefix.
            If number.Trim.Length <= dialPrefixCharacterLength Then dialPrefix = String.Empty

            ' The VX line's CLI is set to the number without the prefix.
            vxLine.CLI = number

            ' Mute conference devices
            LockConferenceDeviceLines(device, True)

            ' vSet devices are recognised here by their name prefix. The device's vSet client
            ' dials the prefixed number.
            If device.DeviceName.ToLower.StartsWith("vset") Then
                vSetHook.ConnectedClient(device.DeviceIPAddress).LineCommand(LineCommandType.OnCall, line, dialPrefix & number)
            Else

                ' The buddy route looks up the phone by the mapped address's IP and sets its
                ' current line before dialling. The call goes out through that buddy's studio to
                ' the handset at the same IP.
                If device.Handset AndAlso mappedAddress.Address IsNot Globals.LocalIp Then

                    Dim addressString = mappedAddress.Address.ToString
                    _VoipPhones("SoftPhone " & addressString).CurrentVxLine = vxLine
                    _VoipPhones("SoftPhone " & addressString).VxHandset.VxStudio.CallLine(vxLine.LineNumber, dialPrefix & number, addressString)

                Else

                    ' Other devices dial through the master studio on their owner index. If a
                    ' master softphone exists, it records this line as its current call, and
                    ' ProcessLineState uses that to show a ringing outgoing call on hybrid 0.
                    _VxStudio.Dial(vxLine, device.OwnerIndex, dialPrefix & number)
                    If _AudioDeviceVxHandset IsNot Nothing Then
                        _AudioDeviceVxHandset.CurrentLine = vxLine
                    End If

                End If

            End If

            ' Un mute conference devices
            LockConferenceDeviceLines(device, False)

        End If

    End Sub

#End Region

#Region "DTMF"

    ''' <summary>
    ''' Always goes through the master studio. The device argument is not used, and line is the VX
    ''' line number.
    ''' </summary>
    Public Overrides Sub SendDTMF(ByVal keycode As Char, ByVal line As Integer, device As VirtualDevice)

        _VxStudio.VxStudio.SendDTMF(line, keycode)

    End Sub

#End Region

#Region "VX Service"

    ''' <summary>
    ''' Lists the VX studios (skipping the entry keyed "Inactive") and sets _VxStudio and _Vx.Studio
    ''' from the choice. A single studio is taken without showing the dialog.
    ''' </summary>
    Private Sub SelectVxStudio()
        'Get studios
        Using dialog = New DialogSelectList(My.Resources.XScreenSelectStudio, True, "defaultstudio", "promptstudio")

            For Each de In Vx.AllStudios
                If de.Key = "Inactive" Then Continue For
                dialog.ListBox1.Items.Add(de.Value)
            Next
            dialog.ListBox1.SelectedIndex = 0
            dialog.ListBox1.Focus()
            dialog.Icon = Core.My.Resources.Resources.IQIcon
            dialog.ShowInTaskbar = True
            ' With one entry, the studio service is built and success is signalled at once.
            If dialog.ListBox1.Items.Count = 1 Then
                Dim sel As String = dialog.ListBox1.SelectedItem.ToString()
                For Each kvp In Vx.AllStudios
                    If kvp.Value = sel Then
                        _VxStudio = New VxService(_Vx, kvp.Key, kvp.Value)
                        _Vx.Studio = _VxStudio
                        _AttachSuccess = True
                        _Attached.Set()
                        Exit For
                    End If
                Next
                Exit Sub
            End If
            ' The dialog's stored default (the "defaultstudio" setting) is used without showing
            ' the dialog, unless prompting is on or the default names no known studio. For
            ' example, with prompting off and a valid default, that studio is chosen silently.
            Dim result = DialogResult.OK
            Dim defValue As String = dialog.CheckForDefaultValue()
            Dim prompt As Boolean = dialog.Prompt
            If prompt Or Not (String.IsNullOrEmpty(defValue) = False AndAlso
                Vx.AllStudios.ContainsValue(defValue)) Then
                defValue = String.Empty
                Core.Globals.BringToFront(dialog.Handle)
                result = dialog.ShowDialog(_Owner)
            End If
            Select Case result
                Case DialogResult.OK
                    ' The list box selection is used only when there is no usable default, which
                    ' covers every case where the dialog was shown, because defValue was cleared
                    ' before showing it.
                    If String.IsNullOrEmpty(defValue) OrElse Not Vx.AllStudios.ContainsValue(defValue) Then
                        defValue = dialog.ListBox1.SelectedItem
                    End If
                    For Each kvp In Vx.AllStudios
                        If kvp.Value = defValue Then
                            _VxStudio = New VxService(_Vx, kvp.Key, kvp.Value)
                            _Vx.Studio = _VxStudio
                            Exit For
                        End If
                    Next

                    _AttachSuccess = True
                    _Attached.Set()
                ' Any result other than OK, such as Cancel, signals failure, and the constructor
                ' then throws OperationCanceledException.
                Case Else
                    _AttachSuccess = False
                    _Attached.Set()
            End Select
        End Using

    End Sub

    Private Sub SelectVxShow()

        Using dialog As New DialogSelectList(My.Resources.XScreenSelectShow, True, "defaultshow", "promptshow")

            ' The shows are stored in Vx.AllShows under the studio description before the list is
            ' filled.
            Dim shows = _VxStudio.Shows()
            Vx.AllShows(_VxStudio.StudioDescription) = shows
            For Each de In shows
                dialog.ListBox1.Items.Add(de.Value)
            Next
            dialog.ListBox1.SelectedIndex = 0
            dialog.ListBox1.Focus()
            dialog.Icon = Core.My.Resources.Resources.IQIcon
            dialog.ShowInTaskbar = True
            ' A single show is connected and signalled without a dialog, and its name becomes
            ' SelectedShow.
            If dialog.ListBox1.Items.Count = 1 Then
                Dim sel As String = dialog.ListBox1.SelectedItem.ToString()
                For Each kvp In shows
                    If kvp.Value = sel Then
                        _VxShow = kvp.Key
                        _VxStudio.ConnectToShow(_VxShow)
                        _AttachSuccess = True
                        _Attached.Set()
                        _SelectedShow = kvp.Value
                        Exit For
                    End If
                Next
                Exit Sub
            End If
            Dim result = DialogResult.OK
            Dim defValue As String = dialog.CheckForDefaultValue()
            Dim prompt As Boolean = dialog.Prompt
            ' The dialog is skipped when prompting is off and the stored "defaultshow" value is
            ' known. The OK branch then uses the list box selection.
            If prompt Or Not (String.IsNullOrEmpty(defValue) = False AndAlso
                _Vx.Shows.ContainsValue(defValue)) Then
                defValue = String.Empty
                Core.Globals.BringToFront(dialog.Handle)
                result = dialog.ShowDialog(_Owner)
            End If
            Select Case result
                Case DialogResult.OK
                    defValue = dialog.ListBox1.SelectedItem.ToString
                    For Each kvp In shows
                        If kvp.Value = defValue Then
                            _VxShow = kvp.Key
                            _VxStudio.ConnectToShow(_VxShow)
                            _SelectedShow = defValue
                            Exit For
                        End If
                    Next

                    _AttachSuccess = True
                    _Attached.Set()
                Case Else
                    _AttachSuccess = False
                    _Attached.Set()
            End Select
        End Using

    End Sub

    ''' <summary>
    ''' Turns the VX line's current state into virtual-line state, a phonecall session and device
    ''' membership. Call-related states also re-place the call on the device matching the reported
    ''' hybrid. It runs under the same lock as ChangeLineComment, so a comment never goes out while
    ''' a buddy softphone's call is being moved off its device and back.
    ''' </summary>
    Private Sub ProcessLineState(ByVal vxLine As VxLine)

        SyncLock _VxStudio

            ' Whether a buddy softphone holds this call is worked out before any state change,
            ' because later steps clear the phone's current line.
            Dim IsVoipCall As Boolean
            Dim screened As Boolean
            Dim vxDevice As VirtualDevice = Nothing
            Dim device As VirtualDevice
            Dim hybridNumber As Integer
            Dim lineDevice As VirtualDevice

            ' Check if the call existed on a vxvoip handset
            IsVoipCall = Not FindVxVoipDevice(vxLine.Line.PhonecallSession) Is Nothing

            ' A session created before the VX knew the caller keeps the CLI "Unavailable". It
            ' takes the real CLI once one arrives, and empty or "NULL" values are ignored.
            If vxLine.Line.HasSession AndAlso
                vxLine.CLI <> String.Empty AndAlso
                vxLine.CLI <> "NULL" AndAlso
                vxLine.Line.PhonecallSession.GetCLI = "Unavailable" Then

                vxLine.Line.PhonecallSession.SetCLI(vxLine.CLI)

            End If

            Select Case vxLine.LineState

                ' On idle or dropped, the call record is completed only if a device held the call.
                ' The session is then removed from the line and from any softphone, and the line
                ' becomes available again with an Unknown state.
                Case VxStudioLineStateChangedEventArgs.VxLineState.LineIdle, VxStudioLineStateChangedEventArgs.VxLineState.CallDropped

                    ' Making a line available
                    If vxLine.Line.HasSession Then

                        ' ProcessLine available means the line should have been dropped 
                        ' but has been dropped from another panel session for this line.
                        ' Note the lineState change code is contained in the sessionRemoved event of the line

                        vxDevice = FindDevice(vxLine.Line.PhonecallSession)
                        If vxDevice Is Nothing = False Then
                            vxLine.Line.PhonecallSession.CompleteCallRecord()
                            vxDevice.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                        End If

                        vxLine.Line.RemoveSession()

                        ' If the call was on a vxvoip device deal with it
                        RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)

                    End If

                    vxLine.CLI = ""
                    If vxLine.Line.Available = False Then vxLine.Line.Available = True : vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Unknown


                Case VxStudioLineStateChangedEventArgs.VxLineState.LineUnavailable

                    'Making a line unavailable
                    If vxLine.Line.Available = True Then vxLine.Line.Available = False : vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Unknown

                Case Else

                    If vxLine.Line.HasSession = False Then
                        screened = (vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.LineScreening)
                        ' Any other state creates a session if the line has none. The session
                        ' starts screened only when the line is in LineScreening.
                        Dim session = New PhonecallSessionVx(screened,
                                                             vxLine.CLI,
                                                             _Providers("vx"),
                                                             vxLine.LineNumber)
                        session.LineNumber = vxLine.LineNumber
                        vxLine.Line.AddSession(session)
                    End If

                    ' The session is marked established the first time it reaches a state outside
                    ' these screening, idle, seizing-manager and hybrid-switch cases.
                    If vxLine.Line.PhonecallSession.Established = False _
                        AndAlso vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.LineScreening _
                        AndAlso vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.LineIdle _
                        AndAlso vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.CallOnHoldToSeizingManager _
                        AndAlso vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLiveIfbHybrid _
                        AndAlso vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.LinkingInProgressAlternate Then

                        vxLine.Line.PhonecallSession.OnSessionEstablished()

                    End If

                    ' -1 means the call belongs on no hybrid. The branches below set a hybrid only
                    ' for states that have one.
                    hybridNumber = -1

                    ' not a hybrid device
                    If vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.Incoming _
                        AndAlso vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.LinkingInProgressAlternate _
                        AndAlso vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLiveMasterHybrid _
                        AndAlso vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLiveIfbHybrid Then

                        ' Try and configure the dragright from vset hack
                        If _allowVsetControl AndAlso vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.LineScreening Then
                            ' Skipped while screening, so a call under screening does not raise
                            ' call-switch details.
                            Me.OnSwitchCallDetails(vxLine.Line)
                        End If

                        ' Hold and locked states take the VX-reported hybrid. On-air states leave
                        ' -1, so any device holding the call loses it further down.
                        Select Case vxLine.LineState
                            Case VxStudioLineStateChangedEventArgs.VxLineState.CallOnHold

                                hybridNumber = vxLine.Hybrid
                                vxLine.Line.State = Core.VirtualLine.LineState.OnHold
                                If _allowVsetControl AndAlso
                                    vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLive Then
                                    OnSwitchCallDetails(vxLine.Line)
                                End If

                            Case VxStudioLineStateChangedEventArgs.VxLineState.LineLocked
                                hybridNumber = vxLine.Hybrid
                                vxLine.Line.State = Core.VirtualLine.LineState.Locked

                            ' Talking belongs to the master at index 0, unless a vSet has seized
                            ' this line. In that case the device with the vSet's IP receives the
                            ' call, and hybridNumber counts the devices passed before it.
                            Case VxStudioLineStateChangedEventArgs.VxLineState.LineTalking,
                                 VxStudioLineStateChangedEventArgs.VxLineState.CommentTalk

                                hybridNumber = 0
                                Dim seizingClient As vSetClient = If(vSetHook Is Nothing, Nothing, vSetHook.GetClientBySeizedLineNumber(vxLine.LineNumber))

                                If seizingClient IsNot Nothing Then

                                    For Each device In _Devices.Values

                                        If device.DeviceIPAddress = seizingClient.IPAddressOfDevice Then
                                            If vxLine.Line.HasSession Then
                                                If Not device.HasSession(vxLine.Line.PhonecallSession.GUID) Then
                                                    device.AddSession(vxLine.Line, True)
                                                End If
                                            End If
                                            Exit For
                                        End If

                                        ' For example, if the seizing vSet's device is third in
                                        ' _Devices, the count reaches 2 when it is found.
                                        hybridNumber += 1

                                    Next

                                End If

                                ' In the virtual line model, talking to a producer shows as OnHold
                                ' and not InUse.
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.OnHold

                            Case VxStudioLineStateChangedEventArgs.VxLineState.LineOnAir, VxStudioLineStateChangedEventArgs.VxLineState.CommentOnAir
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.InUse

                            Case VxStudioLineStateChangedEventArgs.VxLineState.EnteringAddressBookNumber ' A new incoming call handled by the panel
                                hybridNumber = -1
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.OnHold

                            Case Else
                                ' unknown state
                                VxTcpClient.Log.WriteVerbose("Unexpected line {0} state - {1}", vxLine.LineNumber, vxLine.CallState)

                        End Select

                    End If

                    ' A call is being established
                    If vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.Incoming Or
                        vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.LinkingInProgressAlternate Then

                        ' Incoming and linking states override the mapping above: the line rings
                        ' and the call belongs to the hybrid the VX reports.
                        vxLine.Line.State = Core.VirtualLine.LineState.Ringing
                        hybridNumber = vxLine.Hybrid

                    End If

                    ' CommentOnAir marks the call screened. Any other state except LineOnAir and
                    ' CallOnHold unmarks it. Both changes are raised with Guid.Empty, so
                    ' Line_PhonecallPropertyChanged ignores them.
                    If vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.CommentOnAir Then
                        If vxLine.Line.PhonecallSession.Phonecall.Screened = False Then
                            vxLine.Line.PhonecallSession.Phonecall.Screened = True
                            vxLine.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(vxLine.Line.PhonecallSession.Phonecall.DbCallGuid,
                                                                                                          Guid.Empty,
                                                                                                          Core.CallLogEventArgs.PropertyType.Screened,
                                                                                                  True))
                        End If
                    ElseIf vxLine.Line.PhonecallSession.Phonecall.Screened And
                        Not vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.LineOnAir And
                        Not vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.CallOnHold Then
                        vxLine.Line.PhonecallSession.Phonecall.Screened = False
                        vxLine.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(vxLine.Line.PhonecallSession.Phonecall.DbCallGuid,
                                                                                                      Guid.Empty,
                                                                                                      CallLogEventArgs.PropertyType.Screened,
                                                                                                      False))
                    End If

                    ' Handle device that was displaying a vx voip call
                    If hybridNumber >= 0 OrElse IsVoipCall Then
                        ' A call held by a buddy softphone is removed from its device and added
                        ' back, answered unless ringing, so that the device shows the new state.
                        ' The phone keeps this line as its current call.
                        lineDevice = FindVxVoipDevice(vxLine.Line.PhonecallSession)
                        Dim vxHandsetClient = FindVoipByDevice(lineDevice)
                        If Not lineDevice Is Nothing Then

                            ' the line is an vxvoip call so we care for it but it is off-hook so bring it back
                            lineDevice.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                            RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)
                            lineDevice.AddSession(vxLine.Line, Not vxLine.Line.State = Core.VirtualLine.LineState.Ringing)
                            vxHandsetClient.CurrentVxLine = vxLine

                        Else

                            ' Not a vxvoip call so check for other devices
                            lineDevice = FindDevice(vxLine.Line.PhonecallSession)
                            ' Otherwise a device whose owner index differs from the target hybrid
                            ' loses the call.
                            If Not lineDevice Is Nothing AndAlso
                            lineDevice.OwnerIndex <> hybridNumber Then

                                ' rhe line is on a hybrid which is not the right one so remove
                                lineDevice.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                                RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)

                            ElseIf vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.CallLinked AndAlso
                                    vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.CommentTalk Then

                                ' At this stage the vxvoipdevice will have reported ismine = false from hybrid screen
                                ' but on a vset we need to know which hybrid device and now we know which device we are on
                                ' and can set the lines that we share a vset call to our hybrid so we can resume the call
                                ' it should have been removed by the above code
                                For Each hybridDevice In _DevicesByIndex.Values
                                    ' A linked call in comment-talk is removed from every other
                                    ' indexed device, so only the device found above keeps it.
                                    If hybridDevice.HasSession(vxLine.Line.PhonecallSession.GUID) AndAlso
                                        hybridDevice.GUID <> lineDevice.GUID Then
                                        hybridDevice.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                                    End If
                                Next

                            End If

                            ' Add the line to the device if need be
                            If lineDevice Is Nothing OrElse
                            lineDevice.OwnerIndex <> hybridNumber Then
                                ' The call is added to the device at the target hybrid index when
                                ' one exists. Hybrid -1 never matches because device numbers start
                                ' at 0.
                                Dim hybridDevice As VirtualDevice = Nothing
                                If _DevicesByIndex.TryGetValue(hybridNumber, hybridDevice) Then
                                    ' A ringing call is added only for a softphone call, a hybrid
                                    ' above 0, the master softphone's own dialled line, or a vSet
                                    ' device. An incoming call ringing on hybrid 0 with no master
                                    ' softphone is therefore not added.
                                    Try
                                        If vxLine.Line.State <> Core.VirtualLine.LineState.Ringing OrElse
                                        IsVoipCall OrElse
                                        hybridNumber > 0 OrElse
                                        (
                                            _AudioDeviceVxHandset.CurrentLine IsNot Nothing AndAlso
                                        _AudioDeviceVxHandset.CurrentLine Is vxLine) OrElse
                                        hybridDevice.IsVSet Then
                                            hybridDevice.AddSession(vxLine.Line, vxLine.Line.State <> Core.VirtualLine.LineState.Ringing)
                                        End If
                                    Catch ex As Exception
                                        ' Any exception from the test or AddSession falls through
                                        ' to here. The call is then added to the device whose IP
                                        ' matches the vSet seizing this line number, if there is
                                        ' one.
                                        Dim seizingClient As vSetClient = vSetHook.GetClientBySeizedLineNumber(vxLine.LineNumber)

                                        If seizingClient IsNot Nothing Then

                                            For Each vxSDevice In _Devices.Values

                                                If vxSDevice.DeviceIPAddress = seizingClient.IPAddressOfDevice Then
                                                    vxSDevice.AddSession(vxLine.Line, vxLine.Line.State <> Core.VirtualLine.LineState.Ringing)
                                                End If

                                            Next
                                        End If
                                    End Try
                                    If vxHandsetClient IsNot Nothing Then
                                        vxHandsetClient.CurrentVxLine = vxLine
                                    End If
                                End If
                            End If

                        End If

                    Else

                        ' Not a vxvoip call so check for other devices
                        device = FindDevice(vxLine.Line.PhonecallSession)
                        ' With no hybrid and no softphone, a call held by a device with a
                        ' different owner index is removed. For example, an on-air call leaves
                        ' whichever device held it.
                        If device IsNot Nothing AndAlso
                        device.OwnerIndex <> hybridNumber Then

                            ' rhe line is on a hybrid which is not the right one so remove
                            device.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                            RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)

                        End If

                    End If

            End Select


            ' Linked call can exist in vset with 0 devices, if this is the case find a device and add it
            If _allowVsetControl AndAlso vxLine.Line.HasSession Then


                ' Counts the devices that hold the call. A linked call that none holds is given to
                ' the device of the vSet that seized its line.
                Dim Count As Integer = 0
                Dim vxdevice2 As VirtualDevice = FindDevice(vxLine.Line.PhonecallSession)

                For Each remDevice In _Devices.Values
                    If remDevice.HasSession(vxLine.Line.PhonecallSession.GUID) Then
                        Count += 1
                    End If
                Next


                If Count = 0 Then


                    If vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.CallLinked AndAlso vSetHook IsNot Nothing Then


                        Dim seizingClient As vSetClient = vSetHook.GetClientBySeizedLineNumber(vxLine.LineNumber)
                        If seizingClient IsNot Nothing Then
                            For Each vsetdevice In _Devices.Values
                                If vsetdevice.DeviceIPAddress = seizingClient.IPAddressOfDevice Then
                                    vsetdevice.AddSession(vxLine.Line, vxLine.Line.State <> Core.VirtualLine.LineState.Ringing)
                                End If
                            Next
                        End If


                    End If

                End If


            End If


        End SyncLock

    End Sub

    Public Function CallsOnDevices() As Integer

        Dim sessionCount = 0

        Return sessionCount

    End Function

    Private Sub ProcessLineStateOriginal(ByVal vxLine As VxLine)

        SyncLock _VxStudio

            Dim screened As Boolean
            Dim lineDevice As VirtualDevice
            Dim device As VirtualDevice
            Dim handset As Boolean
            Dim hybridNumber As Integer

            ' Check if the call existed on a vxvoip handset
            handset = Not FindVxVoipDevice(vxLine.Line.PhonecallSession) Is Nothing


            Select Case vxLine.LineState


                Case VxStudioLineStateChangedEventArgs.VxLineState.LineIdle, VxStudioLineStateChangedEventArgs.VxLineState.CallDropped

                    If vxLine.Line.HasSession Then
                        ' ProcessLine available means the line should have been dropped 
                        ' but has been dropped from another panel session for this line.
                        ' Note the lineState change code is contained in the sessionRemoved event of the line

                        device = FindDevice(vxLine.Line.PhonecallSession)
                        If device Is Nothing = False Then
                            vxLine.Line.PhonecallSession.CompleteCallRecord()
                            device.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                        End If

                        vxLine.Line.RemoveSession()

                        ' If the call was on a vxvoip device deal with it
                        RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)

                    End If

                    vxLine.CLI = ""
                    If vxLine.Line.Available = False Then vxLine.Line.Available = True : vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Unknown : Exit Sub


                Case VxStudioLineStateChangedEventArgs.VxLineState.LineUnavailable

                    If vxLine.Line.Available = True Then vxLine.Line.Available = False : vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Unknown : Exit Sub

                Case Else

                    If vxLine.Line.HasSession = False Then
                        screened = (vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.LineScreening)
                        Dim session = New PhonecallSessionVx(screened,
                                                             vxLine.CLI,
                                                             _Providers("vx"),
                                                             vxLine.LineNumber)
                        session.LineNumber = vxLine.LineNumber
                        vxLine.Line.AddSession(session)
                    End If

                    If vxLine.Line.PhonecallSession.Established = False AndAlso vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.LineScreening AndAlso
                       vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.LineIdle AndAlso
                       vxLine.LineState <> VxStudioLineStateChangedEventArgs.VxLineState.CallOnHoldToSeizingManager AndAlso
                      vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLiveIfbHybrid AndAlso
                      vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.LinkingInProgressAlternate Then
                        vxLine.Line.PhonecallSession.OnSessionEstablished()
                    End If

                    hybridNumber = -1

                    ' not a hybrid device
                    If vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.Incoming AndAlso
                       vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.LinkingInProgressAlternate AndAlso
                       vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLiveMasterHybrid AndAlso
                      vxLine.CallState <> VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLiveIfbHybrid Then

                        ' Try and configure the dragright from vset hack
                        If _allowVsetControl Then
                            Me.OnSwitchCallDetails(vxLine.Line)
                        End If

                        Select Case vxLine.LineState
                            Case VxStudioLineStateChangedEventArgs.VxLineState.CallOnHold
                                hybridNumber = vxLine.Hybrid
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.OnHold
                                If vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.SwitchToLive AndAlso _allowVsetControl Then
                                    Me.OnSwitchCallDetails(vxLine.Line)
                                End If

                            Case VxStudioLineStateChangedEventArgs.VxLineState.LineLocked
                                hybridNumber = vxLine.Hybrid
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Locked

                            Case VxStudioLineStateChangedEventArgs.VxLineState.LineTalking, VxStudioLineStateChangedEventArgs.VxLineState.CommentTalk
                                hybridNumber = 0
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.OnHold


                            Case VxStudioLineStateChangedEventArgs.VxLineState.LineOnAir, VxStudioLineStateChangedEventArgs.VxLineState.CommentOnAir
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.InUse

                            Case VxStudioLineStateChangedEventArgs.VxLineState.EnteringAddressBookNumber ' A new incoming call handled by the panel
                                hybridNumber = -1
                                vxLine.Line.State = XScreen.Core.VirtualLine.LineState.OnHold

                            Case Else
                                ' unknown state
                                VxTcpClient.Log.WriteVerbose("Unexpected line {0} state - {1}", vxLine.LineNumber, vxLine.CallState)

                        End Select

                    End If

                    ' A call is being established
                    If vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.Incoming Or vxLine.CallState = VxStudioLineStateChangedEventArgs.VxCallState.LinkingInProgressAlternate Then
                        vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Ringing
                        hybridNumber = vxLine.Hybrid
                    End If

                    If vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.CommentOnAir Then
                        If vxLine.Line.PhonecallSession.Phonecall.Screened = False Then
                            vxLine.Line.PhonecallSession.Phonecall.Screened = True
                            vxLine.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(vxLine.Line.PhonecallSession.Phonecall.DbCallGuid,
                                                                                                      Guid.Empty,
                                                                                                      Core.CallLogEventArgs.PropertyType.Screened,
                                                                                                      True))
                        End If
                    ElseIf vxLine.Line.PhonecallSession.Phonecall.Screened And
                        Not vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.LineOnAir And
                        Not vxLine.LineState = VxStudioLineStateChangedEventArgs.VxLineState.CallOnHold Then
                        vxLine.Line.PhonecallSession.Phonecall.Screened = False
                        vxLine.Line.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(vxLine.Line.PhonecallSession.Phonecall.DbCallGuid,
                                                                                                      Guid.Empty,
                                                                                                      CallLogEventArgs.PropertyType.Screened,
                                                                                                      False))
                    End If

                    ' Handle device that was displaying a vx voip call
                    If hybridNumber >= 0 OrElse handset Then
                        lineDevice = FindVxVoipDevice(vxLine.Line.PhonecallSession)
                        Dim vxHandsetClient = FindVoipByDevice(lineDevice)
                        If Not lineDevice Is Nothing Then

                            ' the line is an vxvoip call so we care for it but it is off-hook so bring it back
                            lineDevice.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                            RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)
                            lineDevice.AddSession(vxLine.Line, Not vxLine.Line.State = XScreen.Core.VirtualLine.LineState.Ringing)
                            vxHandsetClient.CurrentVxLine = vxLine

                        Else

                            ' Not a vxvoip call so check for other devices
                            device = FindDevice(vxLine.Line.PhonecallSession)
                            If device IsNot Nothing AndAlso device.OwnerIndex <> hybridNumber Then

                                ' rhe line is on a hybrid which is not the right one so remove
                                device.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                                RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)

                            End If


                            ' Add the line to the device if need be
                            If device Is Nothing OrElse device.OwnerIndex <> hybridNumber Then
                                Dim hybridDevice As VirtualDevice = Nothing
                                If _DevicesByIndex.TryGetValue(hybridNumber, hybridDevice) Then
                                    Try
                                        If vxLine.Line.State <> XScreen.Core.VirtualLine.LineState.Ringing OrElse
                                        handset OrElse hybridNumber > 0 OrElse (_AudioDeviceVxHandset.CurrentLine IsNot Nothing AndAlso _AudioDeviceVxHandset.CurrentLine Is vxLine) Then
                                            hybridDevice.AddSession(vxLine.Line, vxLine.Line.State <> XScreen.Core.VirtualLine.LineState.Ringing)
                                        End If
                                    Catch ex As Exception
                                        If VxStudio.MasterHandsetEnabled AndAlso VxStudio.MasterHandsetType = MasterHandsetType.VSet Then
                                            hybridDevice.AddSession(vxLine.Line, vxLine.Line.State <> XScreen.Core.VirtualLine.LineState.Ringing)
                                        End If
                                    End Try
                                    If vxHandsetClient IsNot Nothing Then
                                        vxHandsetClient.CurrentVxLine = vxLine
                                    End If
                                End If
                            End If

                        End If

                    Else

                        ' Not a vxvoip call so check for other devices
                        device = FindDevice(vxLine.Line.PhonecallSession)
                        If device IsNot Nothing AndAlso device.OwnerIndex <> hybridNumber Then

                            ' rhe line is on a hybrid which is not the right one so remove
                            device.RemoveSession(vxLine.Line.PhonecallSession.GUID)
                            RemoveCallFromVxVoipDevice(vxLine.Line.PhonecallSession)

                        End If

                    End If

            End Select

        End SyncLock

    End Sub

    ''' <summary>
    ''' Returns the buddy phone whose Device is this exact object (a reference comparison), or
    ''' Nothing.
    ''' </summary>
    Private Function FindVoipByDevice(ByVal dvc As VirtualDevice) As BuddyVoipPhone
        For Each vxHandset In _VoipPhones.Values
            If vxHandset.Device Is dvc Then
                Return vxHandset
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up a buddy softphone device by GUID, so Transfer can tell softphone destinations from
    ''' server devices.
    ''' </summary>
    Private Function FindVxVoipDeviceByGuid(ByVal dvcGuid As Guid) As VirtualDevice
        For Each vxHandsetClient In _VoipPhones.Values
            If vxHandsetClient.Device.GUID = dvcGuid Then
                Return vxHandsetClient.Device
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the buddy softphone whose current line carries this exact session object. The master
    ''' softphone is not searched.
    ''' </summary>
    Private Function FindVxVoipDevice(ByVal pcs As PhonecallSession) As VirtualDevice
        For Each vxHandsetClient In _VoipPhones.Values
            If vxHandsetClient.CurrentVxLine IsNot Nothing Then
                If vxHandsetClient.CurrentVxLine.Line.PhonecallSession Is pcs Then
                    Return vxHandsetClient.Device
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the session from the first buddy phone whose current line carries it and stops there.
    ''' The master softphone is checked only when no buddy matched.
    ''' </summary>
    Private Sub RemoveCallFromVxVoipDevice(ByVal pcs As PhonecallSession)

        ' Remove the current call
        For Each vxHandsetClient In _VoipPhones.Values
            If vxHandsetClient.CurrentVxLine IsNot Nothing AndAlso
                vxHandsetClient.CurrentVxLine.Line.PhonecallSession Is pcs Then
                vxHandsetClient.CurrentVxLine = Nothing
                Exit Sub
            End If
        Next


        ' Remove the current master handset
        If _AudioDeviceVxHandset IsNot Nothing Then
            ' The master's current line was set in DialInternal, and clearing it stops
            ' ProcessLineState from treating later ringing on hybrid 0 as its own outgoing call.
            If _AudioDeviceVxHandset.CurrentLine IsNot Nothing AndAlso
                _AudioDeviceVxHandset.CurrentLine.Line.PhonecallSession Is pcs Then
                _AudioDeviceVxHandset.CurrentLine = Nothing
            End If
        End If

    End Sub

    Public Overrides Sub ReinviteCall(ByVal send As Object, ByVal e As CallAudioEventArgs)

    End Sub

    Public Overrides Sub RequestAudio(ByVal recordingGuid As Guid, ByVal callGuid As Guid)

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Raw command that puts call control into talent mode. The constructor sends it before the
    ''' studio is chosen.
    ''' </summary>
    Private Sub SetModeToTalent()

        _Vx.SendMessage("set cc mode=TALENT", "", "")

    End Sub

#End Region

#Region "VX Event handlers"

    ''' <summary>
    ''' Applies a studio LineState event to the matching VxLine, then reprocesses that line. Events
    ''' for line numbers the studio does not hold are ignored.
    ''' </summary>
    Private Sub _VxStudio_LineState(ByVal sender As Object, ByVal e As VxStudioLineStateChangedEventArgs) Handles _VxStudio.LineState

        Dim line As VxLine = Nothing

        ' Aplying message to the VX model
        If _VxStudio.Lines.TryGetValue(e.Line, line) Then

            ' In VB a string compared = Nothing is also true for "", so an empty Remote keeps the
            ' current CLI as the remote. A non-empty Remote overwrites both the remote and the
            ' CLI.
            If e.Remote = Nothing Then
                line.Remote = line.CLI
            Else
                line.Remote = e.Remote
                line.CLI = e.Remote
            End If

            ' All reported fields are copied before the state itself, and ProcessLineState reads
            ' them together. AcceptCalls is the inverse of the busy flag.
            line.Hybrid = e.Hybrid
            line.CallState = e.CallState
            line.Line.AcceptCalls = Not e.IsBusy
            line.LineState = e.LineState

            ' Need to wait to process until line call details have
            ' been update, thread sleep isn't great but the timing is extremelly close
            If Not FindVxVoipDevice(line.Line.PhonecallSession) Is Nothing Then
                Thread.Sleep(100)
            End If

            ' At this point, the line has changed state, does the new state
            ' resolve the symptoms we are interested in?
            ProcessLineState(line)

        End If


    End Sub

#End Region

#Region "Vx Voip device"

    ''' <summary>
    ''' One buddy's softphone: its own studio connection, its handset, the server device it shows
    ''' on, its IP and its client proxy.
    ''' </summary>
    Private Class BuddyVoipPhone

        ''' <summary>
        ''' Set by dial, answer, unhold and transfer, and cleared by RemoveCallFromVxVoipDevice.
        ''' FindVxVoipDevice uses this field to tie a call to the phone.
        ''' </summary>
        Public CurrentVxLine As VxLine ' Shared ressource
        Public VxStudio As VelroTo.VX.VxStudio
        Public VxHandset As AudioDeviceVxHandset
        Public Device As VirtualDevice ' Device of belonging to BuddyClient
        Public BuddyHandsetIp As String
        Public Client As CallProviderClientProxy

        Public Sub New(ByVal studio As VelroTo.VX.VxStudio, ByVal handset As AudioDeviceVxHandset)
            Me.VxStudio = studio
            Me.VxHandset = handset
        End Sub
    End Class

    ''' <summary>
    ''' The base registers the device first. A failure to build the softphone then throws
    ''' ApplicationException with the device already registered.
    ''' </summary>
    Public Overrides Sub AddBuddyVoipDevice(ByVal client As CallProviderClientProxy, ByVal device As VirtualDevice)
        MyBase.AddBuddyVoipDevice(client, device)
        InitVoipPhoneBuddy(device, client)
    End Sub

    ''' <summary>
    ''' Removes the buddy's device from the index table, lets the base disconnect it, and then tears
    ''' down its softphone.
    ''' </summary>
    Public Overrides Sub DisconnectBuddy(ByVal buddy As CallProviderClientProxy, ByVal clientInitiated As Boolean)

        ' The values are copied to an array so the table can be changed during the loop. An empty
        ' table gives an empty array.
        Dim devices(_DevicesByIndex.Count - 1) As VirtualDevice

        _DevicesByIndex.Values.CopyTo(devices, 0)
        For Each device In devices
            ' Only the first device owned by this buddy is removed from the index.
            If device.OwnerId = buddy.ClientGuid Then
                _DevicesByIndex.Remove(device.DeviceNumber)
                Exit For
            End If
        Next

        MyBase.DisconnectBuddy(buddy, clientInitiated)
        RemoveBuddyVoipPhone(buddy)

    End Sub

#End Region

#Region "Call Provider Directory"

    ''' <summary>
    ''' Loaded from the studio on first use and cached. Add, update and delete rebuild the cache.
    ''' </summary>
    Public Overrides Function CallProviderDirectoryEntries() As List(Of CallProviderAddressBookEntry)

        If _callProviderDirectory Is Nothing Then
            RefreshCallProviderDirectory()
        End If

        Return _callProviderDirectory

    End Function

    ''' <summary>
    ''' Replaces the cache with the studio's current address book. Without a studio, the cache
    ''' becomes an empty list.
    ''' </summary>
    Private Sub RefreshCallProviderDirectory()

        _callProviderDirectory = New List(Of CallProviderAddressBookEntry)

        If _VxStudio Is Nothing = False Then
            Dim contactList As List(Of VelroTo.VX.AddressBookEntry) = _VxStudio.VxStudio.GetAddressBookList()

            For Each contact As VelroTo.VX.AddressBookEntry In contactList
                Dim [friend] As New CallProviderAddressBookEntry(contact)
                Log.General.WriteLine("Call provider entry added " & [friend].InternalId.ToString)
                _callProviderDirectory.Add([friend])
            Next
        End If

    End Sub

    Public Overrides Function CallProviderDirectoryName() As String
        Return "VX"
    End Function

    Public Overrides Sub AddCallProviderDirectoryEntry(ByVal toAdd As CallProviderAddressBookEntry)

        If _VxStudio Is Nothing = False Then
            ' New entries are sent with id 0 and take the name and number. The level is set only
            ' when one is given.
            Dim newEntry As New VelroTo.VX.AddressBookEntry(0, toAdd.Name, toAdd.Number)
            If String.IsNullOrEmpty(toAdd.Level) = False Then
                ' The level text must be a name or numeric value of the address-book type enum.
                ' Enum.Parse matches names case-sensitively and throws ArgumentException
                ' otherwise. CallProviderLevels lists the accepted names.
                newEntry.Level = [Enum].Parse(GetType(VelroTo.VX.AddressBookEntryType), toAdd.Level)
            End If
            _VxStudio.VxStudio.AddAddressBookEntry(newEntry)

            RefreshCallProviderDirectory()
            OnCallProviderDirectoryRefreshed()
        End If

    End Sub

    ''' <summary>
    ''' Sends the entry's id, name and number to the studio, then refreshes the cache and raises the
    ''' refreshed event.
    ''' </summary>
    Public Overrides Sub UpdateCallProviderDirectoryEntry(ByVal toUpdate As CallProviderAddressBookEntry)

        If _VxStudio Is Nothing = False Then
            Dim updateEntry As New VelroTo.VX.AddressBookEntry(toUpdate.Id, toUpdate.Name, toUpdate.Number)
            _VxStudio.VxStudio.UpdateAddressBookEntry(updateEntry)

            RefreshCallProviderDirectory()
            OnCallProviderDirectoryRefreshed()
        End If

    End Sub

    ''' <summary>
    ''' Deletes by the studio's entry id, then reloads the cache and notifies listeners.
    ''' </summary>
    Public Overrides Sub DeleteCallProviderDirectoryEntry(ByVal toDelete As Integer)

        If _VxStudio Is Nothing = False Then
            _VxStudio.VxStudio.DeleteAddressBookEntry(toDelete)

            RefreshCallProviderDirectory()
            OnCallProviderDirectoryRefreshed()
        End If

    End Sub

    ''' <summary>
    ''' Names of the address-book type enum, the same names AddCallProviderDirectoryEntry parses.
    ''' </summary>
    Public Overrides Function CallProviderLevels() As String()
        Return [Enum].GetNames(GetType(VelroTo.VX.AddressBookEntryType))
    End Function

    Private Sub RemoveBuddyVoipPhone(ByVal buddy As CallProviderClientProxy)

        Dim vxHandsetClient As BuddyVoipPhone = Nothing

        For Each vxTtrClient In _VoipPhones.Values
            ' Matches the buddy's phone by client GUID. The studio connection is disconnected if
            ' it is connected, and then the studio and handset are disposed.
            If vxTtrClient.Client.ClientGuid = buddy.ClientGuid Then
                If vxTtrClient.VxStudio IsNot Nothing Then
                    If vxTtrClient.VxStudio.IsConnected Then
                        vxTtrClient.VxStudio.Disconnect()
                    End If
                    vxTtrClient.VxStudio.Dispose()
                End If
                If vxTtrClient.VxHandset IsNot Nothing Then
                    vxTtrClient.VxHandset.Dispose()
                End If
                Log.General.WriteLine("Removed buddy VoIP softphone for buddy client {0}", buddy.BinaryClient.RemoteEndPoint.Address.ToString)
                vxHandsetClient = vxTtrClient
                Exit For
            End If
        Next

        ' Removal happens after the loop, because changing a Dictionary during For Each throws
        ' InvalidOperationException. The key is rebuilt from the phone's IP.
        If vxHandsetClient IsNot Nothing Then
            _VoipPhones.Remove(String.Format("SoftPhone {0}", vxHandsetClient.BuddyHandsetIp))
        End If

    End Sub

#End Region

End Class
