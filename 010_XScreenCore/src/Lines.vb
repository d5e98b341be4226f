' Represents one numbered provider line that holds at most one PhonecallSession at a time,
' tracking line state, provider registration status, availability, display colour and audio
' endpoints, and re-raising session activity as its own events. AddSession attaches a session and
' sets the state to ringing or active. The session's established, ended and cancelled events then
' drive State and RemoveSession. Every State assignment raises StateChanged with the current
' colour and device, so colour setters re-assign State to broadcast their change.
' UpdateProviderStatus recomputes availability and idle text separately from call state.
' CallLogFilter maps a call-log filter type to a display label and a data-retrieval delegate.
Imports System.Drawing
Imports VelroTo.Common
<Serializable()> _
Public Class VirtualLine
    Inherits SerializeNoEvents

#Region "Declarations"

#Region "Members"
    ''' <summary>
    ''' Assigned a fresh Guid only by the public constructor; exposed read-only through the GUID
    ''' property.
    ''' </summary>
    Private _GUID As Guid
    ''' <summary>
    ''' WithEvents lets the Handles clauses below hook the session when it is assigned and unhook it
    ''' when it is set to Nothing, so the field must be set directly rather than through a copy.
    ''' </summary>
    <NonSerialized()> _
    Private WithEvents _PhonecallSession As PhonecallSession
    Private _ProviderName As String
    Private _LineNumber As Integer
    Private _LineLabel As String
    Private _IdleText As String
    Private _ProviderStatus As Service.SipStatus
    Private _AcceptCalls As Boolean
    Private _DialPriority As Integer
    Private _IsPriorityLine As Boolean
    ''' <summary>
    ''' Configured availability from the constructor; UpdateProviderStatus copies it into _Available
    ''' only when the provider is registered or noRegister.
    ''' </summary>
    Private _IsAvailable As Boolean
    Private _State As LineState
    ''' <summary>
    ''' Current availability, never set by the constructor, so it stays False until
    ''' UpdateProviderStatus reports registered or noRegister.
    ''' </summary>
    Private _Available As Boolean
    <NonSerialized()> _
    Private _ActiveColour As Color
    <NonSerialized()> _
    Private _ActiveDevice As Guid
    <NonSerialized()> _
    Private _ActiveDeviceLocal As Boolean = True
    ''' <summary>
    ''' While True, _OverrideColour takes precedence over every other colour in LocalActiveColour;
    ''' only SetOverrideActivecolour and ClearOverrideActiveColour change it.
    ''' </summary>
    <NonSerialized()> _
    Private _OverrideActiveColour As Boolean
    <NonSerialized()> _
    Private _OverrideColour As Color
    ''' <summary>
    ''' When null or empty, DiscoverReceiveEndPoint skips STUN and returns the local address
    ''' unchanged.
    ''' </summary>
    Private _StunServer As String
    Private _StunPort As Integer
    <NonSerialized()> _
    Private _LocalAddress As Net.IPAddress
    <NonSerialized()> _
    Private _IsOnHandsetDevice As Boolean
    Private _AudioPort As Integer
#End Region

#Region "Events"
    Public Event SessionAdded As EventHandler(Of LineEventArgs)
    Public Event SessionEstablished As EventHandler
    Public Event SessionRemoving As EventHandler
    Public Event StateChanged As EventHandler(Of VirtualLineStateChangeEventArgs)
    Public Event SessionLocalSDPBodyChanged As EventHandler(Of VelroTo.SIP.SDPBodyEventArgs)
    Public Event SessionRemoteSDPBodyChanged As EventHandler(Of VelroTo.SIP.SDPBodyEventArgs)
    Public Event LocalAudioEndPointChanged As EventHandler(Of PhoneBOX.Audio.EndPointChangedEventArgs)
    Public Event PhoneCallVisualsChanged As EventHandler
    Public Event PhoneCallPropertyChanged As EventHandler(Of CallLogEventArgs)
    Public Event ProviderStatusChanged As EventHandler(Of ProviderStatusChangedEventArgs)
    Public Event AcceptCallChanged As EventHandler(Of AcceptCallsChangedEventArgs)
    Public Event SetDialingCli As EventHandler(Of SetDialingCliEventArgs)
#End Region

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Idle text starts as the plain label and provider status as disconnected; _State keeps its
    ''' default of idle. The restrictions dictionary is stored as given and must not be Nothing if
    ''' GetRestrictionPassword is later called, because that method enumerates its keys.
    ''' </summary>
    Public Sub New(ByVal providerName As String, ByVal lineNumber As Integer, ByVal lineLabel As String, ByVal stunServer As String, ByVal stunPort As Integer, ByVal localAddress As Net.IPAddress, ByVal audioPort As Integer, ByVal dialPriority As Integer, ByVal restrictions As Generic.Dictionary(Of String, String), ByVal isPriorityLine As Boolean, ByVal available As Boolean)
        Me._GUID = Guid.NewGuid
        _ProviderName = providerName
        _LineNumber = lineNumber
        _LineLabel = lineLabel
        _IdleText = _LineLabel
        _ProviderStatus = Service.SipStatus.disconnected
        _ActiveColour = VisualLine.UsedElseWhereColour
        _StunServer = stunServer
        _StunPort = stunPort
        _LocalAddress = localAddress
        _AudioPort = audioPort
        _DialPriority = dialPriority
        _Restrictions = restrictions
        _IsPriorityLine = isPriorityLine
        _IsAvailable = available
    End Sub

    ''' <summary>
    ''' Serialization constructor that only forwards info and context to the SerializeNoEvents base.
    ''' </summary>
    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Methods"

    Public ReadOnly Property GUID() As Guid
        Get
            Return _GUID
        End Get
    End Property

    ''' <summary>
    ''' Changes telephone number on dialing line
    ''' </summary>
    Public Sub SetPhoneNumber(ByVal number As String)
        ' Silently does nothing when the line has no session.
        If _PhonecallSession IsNot Nothing Then PhonecallSession.UpdatePhoneNumber(number)
    End Sub

    ''' <summary>
    ''' Indicates if there is a current SIP session on the line
    ''' </summary>
    Public ReadOnly Property HasSession() As Boolean
        Get
            Return _PhonecallSession IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Indicate that this line is a priority line and cannot be removed from the configuration by the operator.
    ''' </summary>
    Public Property IsPriorityLine() As Boolean
        Get
            Return _IsPriorityLine
        End Get
        Set(ByVal value As Boolean)
            _IsPriorityLine = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the operator can control the line
    ''' </summary>
    Public ReadOnly Property HasControlableSession() As Boolean
        Get
            ' Without a session the line is never controllable. Idle, ringing and held states are
            ' always controllable. Active states are controllable only when an override colour is
            ' set or the active device is local. For example, an active call with
            ' _ActiveDeviceLocal False and no override returns False.
            If _PhonecallSession IsNot Nothing Then
                Select Case State
                    Case VirtualLine.LineState.idle
                        Return True
                    Case VirtualLine.LineState.ringing, VirtualLine.LineState.held, VirtualLine.LineState.held_screened
                        Return True
                    Case VirtualLine.LineState.active, VirtualLine.LineState.active_locked
                        If _OverrideActiveColour Then Return True
                        If _ActiveDeviceLocal Then Return True
                End Select
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The span is currentTime minus the call's StartTime, so subtracting it from currentTime
    ''' yields StartTime. For example, 10:05 minus a 5-minute span gives 10:00. Without a session it
    ''' returns Now rather than currentTime.
    ''' </summary>
    Public Function GetSessionStartTimeOffset(ByVal currentTime As DateTime) As DateTime
        If HasSession Then
            Dim span As TimeSpan = currentTime - (PhonecallSession.Phonecall.StartTime)
            Return currentTime.Subtract(span)
        End If
        Return Now
    End Function

    ''' <summary>
    ''' A second session is rejected by throwing, but the catch only logs it. The existing session
    ''' stays attached, no event is raised and the caller is not told.
    ''' </summary>
    Public Sub AddSession(ByVal session As PhonecallSession)
        Try
            'Confirm we only have one session
            If HasSession Then Throw New InvalidOperationException("The line already has a session associated with it")
            ' The field is assigned before SessionAdded is raised, so handlers see HasSession True
            ' and the WithEvents handlers are already hooked.
            _PhonecallSession = session
            RaiseEvent SessionAdded(Me, New LineEventArgs(Me, _PhonecallSession))
            'Determine if already established
            If PhonecallSession.Established Then
                State = LineState.active
            Else
                State = LineState.ringing
            End If


        Catch ex As Exception
            Log.General.WriteError("Failed to add session - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' SessionRemoving is raised while the session is still attached, so subscribers can still read
    ''' it. Clearing the field then unhooks the session handlers, and setting State to idle
    ''' broadcasts the reset colour. The override colour flag is not cleared here.
    ''' </summary>
    Public Sub RemoveSession()
        Try
            RaiseEvent SessionRemoving(Me, EventArgs.Empty)
            _PhonecallSession = Nothing
            _ActiveColour = VisualLine.UsedElseWhereColour
            _ActiveDevice = Nothing
            _ActiveDeviceLocal = True
            State = LineState.idle
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only the first six members are distinct values; the rest are aliases. Ready equals
    ''' held_screened, so a Select Case on either name matches the same state.
    ''' </summary>
    Public Enum LineState
        idle
        ringing
        active
        held
        held_screened
        active_locked
        Unknown = idle
        Ready = held_screened
        OnHold = held
        InUse = active
        Locked = active_locked
        ActiveLocked = active_locked
    End Enum
    ''' <summary>
    ''' The setter raises StateChanged even when the value is unchanged. The class relies on this in
    ''' State = State to rebroadcast colour and device changes.
    ''' </summary>
    Public Property State() As LineState
        Get
            Return _State
        End Get
        Set(ByVal value As LineState)
            _State = value
            RaiseEvent StateChanged(Me, New VirtualLineStateChangeEventArgs(_State, ActiveColour, _ActiveDevice))
        End Set
    End Property

    Public Sub OnSetDialingCli(ByVal number As String)
        RaiseEvent SetDialingCli(Me, New SetDialingCliEventArgs(number))
    End Sub

    Public ReadOnly Property LineNumber() As Integer
        Get
            Return _LineNumber
        End Get
    End Property

    Public ReadOnly Property PhonecallSession() As PhonecallSession
        Get
            Return _PhonecallSession
        End Get
    End Property

    Public ReadOnly Property IdleText() As String
        Get
            Return _IdleText
        End Get
    End Property

    Public Property Available() As Boolean
        Get
            Return _Available
        End Get
        Set(ByVal value As Boolean)
            _Available = value
        End Set
    End Property


    ''' <summary>
    ''' Order matters to subscribers: StateChanged for active is raised before SessionEstablished.
    ''' </summary>
    Private Sub OnSessionEstablished()
        Try
            State = LineState.active
            RaiseEvent SessionEstablished(Me, EventArgs.Empty)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Disconnected always clears availability and appends the text on a new line, for example
    ''' "Label" then "timeout" on the next line. Connecting keeps the plain label only if the line
    ''' was already available. Registered and noRegister restore the configured availability. Any
    ''' other status clears availability and appends "(status - text)".
    ''' </summary>
    Public Sub UpdateProviderStatus(ByVal status As Service.SipStatus, ByVal text As String)
        Log.General.WriteVerbose("{0} - UpdateProviderStatus - {1}", Me.ToString, status)
        _ProviderStatus = status
        Select Case status
            Case Service.SipStatus.disconnected
                _Available = False
                _IdleText = _LineLabel & vbNewLine & String.Format("{0}", text)
            Case Service.SipStatus.connecting
                If _Available Then
                    _IdleText = _LineLabel
                Else
                    _IdleText = _LineLabel & vbNewLine & "(Connecting)"
                End If
            Case Service.SipStatus.registered, Service.SipStatus.noRegister
                _Available = _IsAvailable
                _IdleText = _LineLabel
            Case Else
                _Available = False
                _IdleText = _LineLabel & vbNewLine & String.Format("({0} - {1})", status, text)
        End Select
        ' Raised after _IdleText is rebuilt, so the event always carries the freshly computed idle
        ' text.
        RaiseEvent ProviderStatusChanged(Me, New ProviderStatusChangedEventArgs(status, IdleText))
    End Sub

    Public ReadOnly Property ProviderStatus() As Service.SipStatus
        Get
            Return _ProviderStatus
        End Get
    End Property

    ''' <summary>
    ''' Precedence is override colour first, then _ActiveColour when the active device is local,
    ''' otherwise UsedElseWhereColour.
    ''' </summary>
    Public ReadOnly Property LocalActiveColour() As Color
        Get
            If _OverrideActiveColour Then
                Return _OverrideColour
            Else
                If _ActiveDeviceLocal Then
                    Return _ActiveColour
                Else
                    Return VisualLine.UsedElseWhereColour
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property ActiveColour() As Color
        Get
            Return LocalActiveColour
        End Get
    End Property
    ''' <summary>
    ''' The setter only logs and stores; unlike SetActiveColour it raises no StateChanged.
    ''' </summary>
    Public Property ActiveDevice() As Guid
        Get
            Return _ActiveDevice
        End Get
        Set(ByVal value As Guid)
            Log.General.WriteLine("{0} - Active Device changed {1}", ToString, value.ToString)
            _ActiveDevice = value
        End Set
    End Property

    Public Property IsOnHandsetDevice() As Boolean
        Get
            Return _IsOnHandsetDevice
        End Get
        Set(ByVal value As Boolean)
            _IsOnHandsetDevice = value
        End Set
    End Property
    ''' <summary>
    ''' An empty Guid leaves the current active device unchanged. The self-assignment of State
    ''' raises StateChanged so listeners receive the new colour and local flag.
    ''' </summary>
    Public Sub SetActiveColour(ByVal colour As Color, ByVal device As Guid, ByVal activeDeviceLocal As Boolean)
        _ActiveColour = colour
        If device <> Nothing Then _ActiveDevice = device
        _ActiveDeviceLocal = activeDeviceLocal
        State = State()
    End Sub

    ''' <summary>
    ''' Raises no event, so listeners only see the override colour on the next State assignment.
    ''' </summary>
    Public Sub SetOverrideActivecolour(ByVal colour As Color, ByVal device As Guid)
        _OverrideColour = colour
        _OverrideActiveColour = True
    End Sub

    Public Sub ClearOverrideActiveColour()
        _OverrideActiveColour = False
    End Sub

    Public Property LocalAddress() As Net.IPAddress
        Get
            Return _LocalAddress
        End Get
        Set(ByVal value As Net.IPAddress)
            _LocalAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Throws when there is no session. Otherwise it is True only when the session's local audio
    ''' endpoint exists and its address equals LocalAddress.
    ''' </summary>
    Public Function IsAudioLocal() As Boolean
        If PhonecallSession Is Nothing Then Throw New NullReferenceException("PhoneCallSession is null")
        If PhonecallSession.LocalAudioEndpoint Is Nothing Then Return False
        If (PhonecallSession.LocalAudioEndpoint.Address.Equals(LocalAddress)) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' For a handset device, the endpoint is the best-fit codec's connection endpoint, with
    ''' ExternalIp substituted when set and the port kept; mappedEndpoint is left as the caller
    ''' passed it. For any other device, the endpoint is LocalAddress with AudioPort, and the mapped
    ''' endpoint comes from DiscoverReceiveEndPoint.
    ''' </summary>
    Public Sub GetAudioEndpoint(ByVal audioDevice As PhoneBOX.Audio.AudioDevice, ByRef localEndpoint As Net.IPEndPoint, ByRef mappedEndpoint As Net.IPEndPoint)
        If TypeOf audioDevice Is PhoneBOX.Audio.AudioDeviceHandset Then
            Dim handsetDevice As PhoneBOX.Audio.AudioDeviceHandset = DirectCast(audioDevice, PhoneBOX.Audio.AudioDeviceHandset)
            Dim cdef As PhoneBOX.Audio.CodecDefinition = Globals.AudioControl.GetBestFitCodecDefinition(handsetDevice.HandsetSession.RemoteSDPBody, handsetDevice.SupportedCodec)
            If handsetDevice.ExternalIp IsNot Nothing Then
                localEndpoint = New Net.IPEndPoint(handsetDevice.ExternalIp, cdef.ConnectionEndpoint.Port)
            Else
                localEndpoint = cdef.ConnectionEndpoint
            End If
        Else
            localEndpoint = New Net.IPEndPoint(LocalAddress, AudioPort)
            mappedEndpoint = DiscoverReceiveEndPoint(localEndpoint.Port)
        End If

    End Sub


    ''' <summary>
    ''' With a STUN server configured, the client asks for the public mapping of the local RTP port
    ''' and throws when none is returned; Using disposes the client on both return and throw.
    ''' Without a server, the result equals the local endpoint.
    ''' </summary>
    Private Function DiscoverReceiveEndPoint(ByVal localRtpPort As Integer) As Net.IPEndPoint
        If Not String.IsNullOrEmpty(_StunServer) Then
            Using client As New VelroTo.Net.STUNClient(_StunServer, _StunPort, LocalAddress, localRtpPort)
                Dim mappedEndpoint As Net.IPEndPoint = client.RequestMappedAddress
                If mappedEndpoint Is Nothing Then Throw New Exception("Failed to discover receive address")
                Return mappedEndpoint
            End Using
        Else
            Return New Net.IPEndPoint(LocalAddress, localRtpPort)
        End If
    End Function

    Private Sub _PhonecallSession_LocalAudioEndpointChanged(ByVal sender As Object, ByVal e As PhoneBOX.Audio.EndPointChangedEventArgs) Handles _PhonecallSession.LocalAudioEndpointChanged
        RaiseEvent LocalAudioEndPointChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Property changes that affect the line's display raise PhoneCallVisualsChanged. A Screened
    ''' change re-assigns State so StateChanged is rebroadcast. Every change is then also forwarded
    ''' as PhoneCallPropertyChanged.
    ''' </summary>
    Private Sub _PhonecallSession_PhonecallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _PhonecallSession.PhonecallPropertyChanged
        Select Case e.PropertyName
            Case CallLogEventArgs.PropertyType.Name, CallLogEventArgs.PropertyType.Location, CallLogEventArgs.PropertyType.Number, CallLogEventArgs.PropertyType.Point, CallLogEventArgs.PropertyType.AlertLevel, CallLogEventArgs.PropertyType.Category
                RaiseEvent PhoneCallVisualsChanged(Me, EventArgs.Empty)
            Case CallLogEventArgs.PropertyType.Screened
                State = State
        End Select
        RaiseEvent PhoneCallPropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Cancellation and normal end both converge on RemoveSession, so the line returns to idle
    ''' either way.
    ''' </summary>
    Private Sub _PhonecallSession_SessionCancelled(ByVal sender As Object, ByVal e As EventArgs) Handles _PhonecallSession.SessionCancelled
        RemoveSession()
    End Sub

    Private Sub _PhonecallSession_SessionEnded(ByVal sender As Object, ByVal e As EventArgs) Handles _PhonecallSession.SessionEnded
        RemoveSession()
    End Sub

    Private Sub _PhonecallSession_SessionEstablished(ByVal sender As Object, ByVal e As EventArgs) Handles _PhonecallSession.SessionEstablished
        ' An establish event while the line is already active or held is ignored, so a call
        ' resumed from hold keeps its held state. Active_locked is not listed and would be set
        ' back to active.
        Select Case State
            Case VirtualLine.LineState.active, VirtualLine.LineState.held, VirtualLine.LineState.held_screened
            Case Else
                OnSessionEstablished()
        End Select
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("VirtualLine {0} - {1}", _LineNumber, _LineLabel)
    End Function

    Private Sub _PhonecallSession_SessionLocalSDPBodyChanged(ByVal sender As Object, ByVal e As VelroTo.SIP.SDPBodyEventArgs) Handles _PhonecallSession.SessionLocalSDPBodyChanged
        RaiseEvent SessionLocalSDPBodyChanged(Me, e)
    End Sub

    Private Sub _PhonecallSession_SessionReinvite(ByVal sender As Object, ByVal e As VelroTo.SIP.OfferingEventArgs) Handles _PhonecallSession.SessionReinvite
        ' Non-SDP re-invites are rejected. Without the HD licence, a best-fit G722 or G711 codec
        ' leaves e.Accept untouched and any other codec is rejected. With HD, every parseable
        ' offer is accepted. A failure while choosing a codec is logged and the offer rejected.
        If e.Request.ContentType = "application/sdp" Then
            Try
                Dim bestfit As PhoneBOX.Audio.CodecDefinition = Globals.AudioControl.GetBestFitCodecDefinition(e.Request.Body, Globals.SupportedCodecs)
                If Not Licensing.HD Then
                    Select Case bestfit.Codec
                        Case PhoneBOX.Audio.CodecDefinition.Codecs.G722
                        Case PhoneBOX.Audio.CodecDefinition.Codecs.G711
                            Return
                        Case Else
                            e.Accept = VelroTo.SIP.OfferingEventArgs.AcceptType.no
                    End Select
                Else
                    e.Accept = VelroTo.SIP.OfferingEventArgs.AcceptType.yes
                End If
            Catch ex As Exception
                Log.General.WriteWarning("Provider_Offering - GetPayload - {0}", ex.ToString)
                e.Accept = VelroTo.SIP.OfferingEventArgs.AcceptType.no
            End Try
        Else
            e.Accept = VelroTo.SIP.OfferingEventArgs.AcceptType.no
        End If
    End Sub

    Private Sub _PhonecallSession_SessionRemoteSDPBodyChanged(ByVal sender As Object, ByVal e As VelroTo.SIP.SDPBodyEventArgs) Handles _PhonecallSession.SessionRemoteSDPBodyChanged
        RaiseEvent SessionRemoteSDPBodyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Must be paired with RemoveClientHandlers for the same client instance, since RemoveHandler
    ''' only detaches delegates with the same target and method. Calling this twice subscribes the
    ''' client twice.
    ''' </summary>
    Public Sub AddClientHandlers(ByVal client As CallProviderClientProxy)
        AddHandler SessionAdded, AddressOf client.OnLineSessionAdded
        AddHandler SessionEstablished, AddressOf client.OnLineSessionEstablished
        AddHandler SessionRemoving, AddressOf client.OnLineSessionRemoving
        AddHandler StateChanged, AddressOf client.OnLineStateChanged
        AddHandler SessionLocalSDPBodyChanged, AddressOf client.OnLineSessionLocalSDPBodyChanged
        AddHandler SessionRemoteSDPBodyChanged, AddressOf client.OnLineSessionRemoteSDPBodyChanged
        AddHandler LocalAudioEndPointChanged, AddressOf client.OnLineLocalAudioEndPointChanged
        AddHandler ProviderStatusChanged, AddressOf client.OnLineProviderStatusChanged
        AddHandler PhoneCallPropertyChanged, AddressOf client.OnLinePhonecallPropertyChanged
        AddHandler AcceptCallChanged, AddressOf client.OnAcceptCallsChanged
    End Sub

    Public Sub RemoveClientHandlers(ByVal client As CallProviderClientProxy)
        RemoveHandler SessionAdded, AddressOf client.OnLineSessionAdded
        RemoveHandler SessionEstablished, AddressOf client.OnLineSessionEstablished
        RemoveHandler SessionRemoving, AddressOf client.OnLineSessionRemoving
        RemoveHandler StateChanged, AddressOf client.OnLineStateChanged
        RemoveHandler SessionLocalSDPBodyChanged, AddressOf client.OnLineSessionLocalSDPBodyChanged
        RemoveHandler SessionRemoteSDPBodyChanged, AddressOf client.OnLineSessionRemoteSDPBodyChanged
        RemoveHandler LocalAudioEndPointChanged, AddressOf client.OnLineLocalAudioEndPointChanged
        RemoveHandler ProviderStatusChanged, AddressOf client.OnLineProviderStatusChanged
        RemoveHandler PhoneCallPropertyChanged, AddressOf client.OnLinePhonecallPropertyChanged
        RemoveHandler AcceptCallChanged, AddressOf client.OnAcceptCallsChanged
    End Sub

    ''' <summary>
    ''' Indicates if the operator can dial out on this line
    ''' </summary>
    Public Property AcceptCalls() As Boolean
        Get
            ' Priority lines always report True whatever the stored flag.
            Return _IsPriorityLine Or _AcceptCalls
        End Get
        Set(ByVal value As Boolean)
            ' The event carries the stored _AcceptCalls, not the getter's combined value. Setting
            ' False on a priority line therefore announces False while the getter still returns
            ' True.
            _AcceptCalls = value
            OnAcceptCallsChanged()
        End Set
    End Property

    Private Sub OnAcceptCallsChanged()
        RaiseEvent AcceptCallChanged(Me, New AcceptCallsChangedEventArgs(_ProviderName, _AcceptCalls))
    End Sub

    ''' <summary>
    ''' Gets the provider name for the line
    ''' </summary>
    Public ReadOnly Property ProviderName() As String
        Get
            Return _ProviderName
        End Get
    End Property

    ''' <summary>
    ''' Gets the order in which the line will be dial before default providers.  0 indicates now dial preference
    ''' </summary>
    Public ReadOnly Property DialPriority() As Integer
        Get
            Return _DialPriority
        End Get
    End Property

    Private _Restrictions As Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Returns the password of the first key the number starts with, in the dictionary's
    ''' enumeration order, or Nothing when no key matches. For example, a key "09" matches "0912".
    ''' The one-argument StartsWith compares using the current culture.
    ''' </summary>
    Public Function GetRestrictionPassword(ByVal number As String) As String
        For Each pattern As String In _Restrictions.Keys
            If number.StartsWith(pattern) Then
                Return _Restrictions(pattern)

            End If
        Next
        Return Nothing
    End Function

    Public ReadOnly Property AudioPort() As Integer
        Get
            Return _AudioPort
        End Get
    End Property

#End Region


End Class

#Region "Call Log View support"
''' <summary>
''' Pairs a call-log filter type with the label shown for it and the delegate that fetches filtered
''' call-log data.
''' </summary>
Public Class CallLogFilter
    Private _filterType As CallLogFilterType
    Private _filterDescription As String

    Private _filterProvider As GetCallLogWithFilter

    Public ReadOnly Property FilterType() As CallLogFilterType
        Get
            Return _filterType
        End Get
    End Property

    Public ReadOnly Property FilterDataProvider() As GetCallLogWithFilter
        Get
            Return _filterProvider
        End Get
    End Property
    Public ReadOnly Property FilterDescription() As String
        Get
            Return _filterDescription
        End Get
    End Property

    ''' <summary>
    ''' Criteria is a placeholder choice with no data provider, so callers must check
    ''' FilterDataProvider for Nothing. Any unlisted enum value throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub New(ByVal filterType As CallLogFilterType)
        _filterType = filterType
        Select Case _filterType
            Case CallLogFilterType.Name
                _filterDescription = "Name"
                _filterProvider = New GetCallLogWithFilter(AddressOf Data.Call.GetCallLogFilterByName)
            Case CallLogFilterType.Location
                _filterDescription = "Location"
                _filterProvider = New GetCallLogWithFilter(AddressOf Data.Call.GetCallLogFilterByLocation)
            Case CallLogFilterType.Point
                _filterDescription = "Point"
                _filterProvider = New GetCallLogWithFilter(AddressOf Data.Call.GetCallLogFilterByPoint)
            Case CallLogFilterType.Number
                _filterDescription = "Number"
                _filterProvider = New GetCallLogWithFilter(AddressOf Data.Call.GetCallLogFilterByNumber)
            Case CallLogFilterType.Criteria
                _filterDescription = "Please select..."
                _filterProvider = Nothing
            Case Else
                Throw New ArgumentOutOfRangeException("filterType", "Unknow enum value for CallLogFilterType")
        End Select
    End Sub
End Class

#End Region
