' Holds the call sessions attached to one phone-like device, keyed by session GUID, and relays
' what happens to them and to the device as events. User commands such as dial, answer, unhold,
' transfer, drop and lock enter through the wrapper methods. Most of these queue a private
' delegate with BeginInvoke, so the caller returns at once; the queued On method then raises a
' command event carrying the device GUID and the line or call GUID. AddSession subscribes to a
' session's events and stores it. When that session is cancelled or ends, RemoveSession
' unsubscribes it, drops it from the dictionary and raises SessionRemoved. Colour, fader and
' conference state live in fields and announce changes through their own events, while
' runtime-only members are marked NonSerialized.
Imports VelroTo.Common
Imports VelroTo.Net
Imports VelroTo.Common.Extensions
Imports PhoneBOX.Audio
Imports VelroTo.SIP
Imports System.Runtime.Serialization
Imports System.Net
Imports PhoneBOX.Audio.MediaSuite

''' <summary>
''' Represents the different phonecalls assocaited with a device 
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class VirtualDevice
    Inherits SerializeNoEvents

    ''' <summary>
    ''' Assigned once by the constructor into DeviceType; nothing in this class branches on it, and
    ''' IsVSet looks at DeviceName instead.
    ''' </summary>
    Enum DeviceTypes
        None
        Handset
        Headset
        Hybrid

        BuddyNx
        BuddyVx
        ClientDevice
        TalentOrDirector
        VirtualHandset
        Phone
        VSet
    End Enum

    Public DeviceType As DeviceTypes = DeviceTypes.None

    ''' <summary>
    ''' Fixed by the constructor for the life of the device. AddSession and HasMaxSessions compare
    ''' the current session count against it with a strict greater-than.
    ''' </summary>
    Public ReadOnly MAXCALLS As Integer

#Region "Fields"

    ''' <summary>
    ''' Identity sent as the device GUID in every command event and as the owner GUID when a line is
    ''' coloured; a fresh one is made per construction, so two devices built from equal arguments
    ''' stay distinct.
    ''' </summary>
    Private _GUID As Guid
    <NonSerialized()> _
    Public AudioDevice As AudioDevice
    ''' <summary>
    ''' Keyed by each session's PhonecallSessionGuid. Entries enter only through AddSession and
    ''' leave through the RemoveSession overloads, but the PhonecallSessions property hands out this
    ''' same instance, so callers can also change it directly.
    ''' </summary>
    <NonSerialized()> _
    Private _PhonecallSessions As New Dictionary(Of Guid, PhonecallSession)
    ''' <summary>
    ''' Colour given to the constructor, used while the fader is closed; the open colour below is
    ''' fixed at red.
    ''' </summary>
    Private _ActiveColourFaderClosed As Color
    Private _ActiveColourFaderOpen As Color = Color.Red
    Private _OwnerGuid As Guid
    Private _DisplayPrefix As String
    Public DeviceNumber As Integer
    ''' <summary>
    ''' Picks the letter in DeviceTitle, where 0 means "H" and 1 upwards maps to "A" upwards.
    ''' </summary>
    Private _OwnerIndex As Integer
    <NonSerialized()> _
    Private _LocalDevice As Boolean
    <NonSerialized()> _
    Private _LocalHardwareDevice As Boolean = True
    <NonSerialized()> _
    Private _ConferenceMode As Boolean
    Private _Handset As Boolean
    <NonSerialized()> _
    Private _VisualDevice As VisualDevice
    ''' <summary>
    ''' Starts closed, so ActiveColourCurrent initially returns the colour passed to the
    ''' constructor.
    ''' </summary>
    Private _FaderClosed As Boolean = True

#End Region

#Region "Events"

    ' Notifies the clients of changes to the connection state of the device
    Public Event DeviceConnectionStateChanged As EventHandler(Of DeviceConnectionStateChangedEventArgs)
    ' Notifies the user control that a new line has been added
    Public Event SessionAdded As EventHandler(Of SessionAddedEventArgs)
    ' Notifies the user control that a line has been connected
    Public Event SessionEstablished As EventHandler(Of PhonecallSessionGuidEventArgs)
    ' Notifies user control that a line has been removed
    Public Event SessionRemoved As EventHandler(Of PhonecallSessionGuidEventArgs)
    ' Notifies user control that the remote sdp body has changed
    Public Event SessionRemoteSDPBodyChanged As EventHandler(Of PhonecallSessionGuidEventArgs)
    ' Notifies user control that a line has been unheld
    Public Event SessionUnheld As EventHandler(Of PhonecallSessionGuidEventArgs)
    ' Notifies user control that a call log record has changed
    ' Listened to by user control or libary
    Public Event PhonecallPropertyChanged As EventHandler(Of CallLogEventArgs)

#End Region

#Region "Command Event Wrappers"

#Region "Events"

    ''' <summary>
    ''' The handler receives OnDialResult as the callback, so it can report the outcome back into
    ''' this device.
    ''' </summary>
    Public Event DialLine(ByVal deviceGuid As Guid, ByVal lineGuid As Guid, ByVal number As String, ByVal dialResult As CallProvider.DialResultDelegate, ByVal codecDefinition As CodecDefinition)
    Public Event UnHold(ByVal deviceGuid As Guid, ByVal lineGuid As Guid)
    Public Event AnswerNext(ByVal deviceGuid As Guid)
    Public Event Answer(ByVal deviceGuid As Guid, ByVal lineGuid As Guid)
    Public Event TransferFromDevice(ByVal destinationDeviceGuid As Guid, ByVal callGuid As Guid)
    Public Event TransferFromLine(ByVal destinationDeviceGuid As Guid, ByVal lineGuid As Guid)
    Public Event DropCall(ByVal phoneCallSession As Guid)
    Public Event LockCall(ByVal phoneCallSession As Guid)
    ''' <summary>
    ''' Raised from OnDialResult with the number, success flag and response of a finished dial
    ''' attempt.
    ''' </summary>
    Public Event DialResult As EventHandler(Of DialFailedEventArgs)

    ''' <summary>
    ''' Raised by both the ConferenceMode setter and SetConferenceModeWithoutForwarding; the first
    ''' argument of ConferenceModeEventArgs tells handlers which of the two it came from.
    ''' </summary>
    Public Event ConferenceModeChanged As EventHandler(Of ConferenceModeEventArgs)
    Public Event ReinviteCall As EventHandler(Of CallAudioEventArgs)

#End Region

#Region "Local Command Events"

    ' Notifies the user control to action the dialing of a line
    Private Delegate Sub DialDeviceDelegate(ByVal number As String, ByVal codec As CodecDefinition)
    ' Notifies the user control to unhold the designated line
    Private Delegate Sub LineDelegate(ByVal line As VirtualLine)
    ''' <summary>
    ''' The private delegates below are bound to the On methods so the public wrappers can run them
    ''' with BeginInvoke on a pool thread, and the events are then raised off the caller's thread.
    ''' The wrappers pass no callback, so the targets log their own exceptions.
    ''' </summary>
    Private Delegate Sub DeviceCallDelegate(ByVal callGuid As Guid)
    Private Delegate Sub DialLineDelegate(ByVal line As VirtualLine, ByVal number As String, ByVal codec As CodecDefinition)
    <NonSerialized()> _
    Private _DialLine As New DialLineDelegate(AddressOf OnDialLine)
    <NonSerialized()> _
    Private _UnHold As New LineDelegate(AddressOf OnUnhold)
    <NonSerialized()> _
    Private _AnswerNext As New Windows.Forms.MethodInvoker(AddressOf OnAnswerNext)
    <NonSerialized()> _
    Private _Answer As New LineDelegate(AddressOf OnAnswer)
    <NonSerialized()> _
    Private _TransferFromLine As New LineDelegate(AddressOf OnTransferFromLine)
    <NonSerialized()> _
    Private _TransferFromDevice As New DeviceCallDelegate(AddressOf OnTransferFromDevice)
    <NonSerialized()> _
    Private _DropCall As New DeviceCallDelegate(AddressOf OnDropCall)
    <NonSerialized()> _
    Private _LockCall As New DeviceCallDelegate(AddressOf OnLockCall)
    <NonSerialized()> _
    Private _DialResult As CallProvider.DialResultDelegate
    Private Delegate Sub ReinviteDelegate(ByVal localAudioEndpoint As IPEndPoint)
    <NonSerialized()> _
    Private _ReinviteCall As New ReinviteDelegate(AddressOf OnReinvite)
    <NonSerialized()> _
    Public CallProvider As CallProvider

#End Region

#End Region

#Region "DeviceName/IPAddress"

#Region "Fields"

    Private _DeviceName As String
    Private _DeviceIPAddress As String
    Private _LocalCommands As Boolean '<For native sip devices

#End Region

#Region "Properties"

    Public Property DeviceName() As String
        Get
            Return _DeviceName
        End Get
        Set(ByVal value As String)
            _DeviceName = value
        End Set
    End Property

    Public Property DeviceIPAddress() As String
        Get
            Return _DeviceIPAddress
        End Get
        Set(ByVal value As String)
            _DeviceIPAddress = value
        End Set
    End Property

#End Region


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Keeps the arguments as given; maxCalls becomes the fixed MAXCALLS, and a new GUID is made
    ''' regardless of the other arguments.
    ''' </summary>
    Public Sub New(ByVal activeColour As Color, ByVal ownerGuid As Guid, ByVal ownerIndex As Integer, ByVal displayPrefix As String, ByVal maxCalls As Integer, ByVal deviceType As DeviceTypes)
        _GUID = Guid.NewGuid
        'Create a new GUID
        _ActiveColourFaderClosed = activeColour
        _OwnerGuid = ownerGuid
        _OwnerIndex = ownerIndex '(if H then index of the radiopanel headphone level control, usually 0)
        _DisplayPrefix = displayPrefix ' used for non xscreen installations, e.g. "V" for virtual, P for PBX (not used)
        Me.DeviceType = deviceType
        Me.MAXCALLS = maxCalls
    End Sub

#Region " Temporary Workaround "

    ''' <summary>
    ''' Case-insensitive prefix test on DeviceName: "VSet-2" and "vset" give True, while Nothing or
    ''' "MyVSet" give False.
    ''' </summary>
    Public Function IsVSet() As Boolean
        If _DeviceName IsNot Nothing AndAlso _DeviceName.ToLower().StartsWith("vset") = True Then Return True
        Return False
    End Function

#End Region

#End Region

#Region "Constructor 2"

    ''' <summary>
    ''' Serialization constructor; it passes the stored data to the base class and assigns none of
    ''' this class's own fields itself.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Command Call Wrapper Functions"

    ''' <summary>
    ''' Asks the CallProvider for a free line; when none is available nothing is dialled and no
    ''' event or error reaches the caller.
    ''' </summary>
    Public Sub Dial(ByVal number As String, ByVal codec As CodecDefinition)

        Dim line = Me.CallProvider.GetFreeDialLine

        If (line IsNot Nothing) Then
            Dial(line, number, codec)
        End If

    End Sub

    ''' <summary>
    ''' Re-raises a recording notice from another source with this device as sender.
    ''' </summary>
    Public Sub CallRecordingAvailableClient(ByVal e As CallRecordingEventArgs)
        RaiseEvent CallRecordingAvailable(Me, e)

    End Sub

    Public Sub CallRecordingDownloadedClient()
        RaiseEvent CallRecordingDownloaded()

    End Sub

    ''' <summary>
    ''' The restriction check runs on the calling thread before anything is queued, so the password
    ''' dialog blocks the caller. A number with no password goes straight to the queue; an empty
    ''' entry cancels silently; a wrong entry shows an error and cancels.
    ''' </summary>
    Public Sub Dial(ByVal line As VirtualLine, ByVal number As String, ByVal codec As CodecDefinition)

        Dim password As String = line.GetRestrictionPassword(number)

        If (Not String.IsNullOrEmpty(password)) Then
            Dim enteredPass As String
            Using dialog As New DialogPassword
                enteredPass = dialog.ShowDialog()
            End Using

            If (String.IsNullOrEmpty(enteredPass)) Then Return
            If (enteredPass <> password) Then
                VelroTo.Common.BBMessageBox.Show(My.Resources.DialPasswordIncorrect, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
        End If

        ' Queued, so Dial returns before the DialLine event has been raised.
        _DialLine.BeginInvoke(line, number, codec, Nothing, Nothing)
    End Sub

    Public Sub UnholdAsync(ByVal line As VirtualLine)
        _UnHold.BeginInvoke(line, Nothing, Nothing)
    End Sub

    Public Sub AnswerAsync(ByVal line As VirtualLine)
        _Answer.BeginInvoke(line, Nothing, Nothing)

    End Sub

    Public Sub AnswerNextAsync()
        _AnswerNext.BeginInvoke(Nothing, Nothing)
    End Sub

    Public Sub TransferAsync(ByVal callGuid As Guid)
        _TransferFromDevice.BeginInvoke(callGuid, Nothing, Nothing)
    End Sub

    Public Sub TransferAsync(ByVal line As VirtualLine)
        _TransferFromLine.BeginInvoke(line, Nothing, Nothing)
    End Sub

    Public Sub DropCallAsync(ByVal phonecallGuid As Guid)
        _DropCall.BeginInvoke(phonecallGuid, Nothing, Nothing)
    End Sub

    Public Sub LockCallAsync(ByVal phonecallGuid As Guid)
        _LockCall.BeginInvoke(phonecallGuid, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Unlike the other wrappers this uses Invoke, so the ReinviteCall event is raised on the
    ''' caller's thread before the method returns.
    ''' </summary>
    Public Sub ReinviteAsync(ByVal localAudioEndpoint As IPEndPoint)
        _ReinviteCall.Invoke(localAudioEndpoint)
    End Sub

#End Region

#Region "Command Events RaisedCall User Control"

    ''' <summary>
    ''' Handler exceptions are logged here rather than passed on, because this normally runs from
    ''' BeginInvoke where nothing would observe them.
    ''' </summary>
    Public Overridable Sub OnDialLine(ByVal line As VirtualLine, ByVal number As String, ByVal codec As CodecDefinition)

        Try
            RaiseEvent DialLine(GUID, line.GUID, number, AddressOf OnDialResult, codec)
        Catch Ex As Exception
            VelroTo.Common.Log.General.WriteError("{0} - OnDialLine - {1}", Me.ToString, Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the provider's result into DialFailedEventArgs, which carries the success flag too,
    ''' so successes are reported as well as failures; the optional DialResultHandler then gets the
    ''' original arguments.
    ''' </summary>
    Public Sub OnDialResult(ByVal e As DialResultEventArgs)
        RaiseEvent DialResult(Me, New DialFailedEventArgs(e.Number, e.Success, e.Response))
        If DialResultHandler IsNot Nothing Then DialResultHandler.Invoke(e)
    End Sub

    Protected Overridable Sub OnUnhold(ByVal line As VirtualLine)
        Try
            RaiseEvent UnHold(GUID, line.GUID)
        Catch Ex As Exception
            VelroTo.Common.Log.General.WriteError("{0} - OnUnhold - {1}", Me.ToString, Ex.ToString)
        End Try
    End Sub

    Protected Overridable Sub OnAnswerNext()
        Try
            RaiseEvent AnswerNext(GUID)
        Catch Ex As Exception
            VelroTo.Common.Log.General.WriteError("{0} - OnAnswerNext - {1}", Me.ToString, Ex.ToString)
        End Try
    End Sub

    Protected Overridable Sub OnAnswer(ByVal line As VirtualLine)
        Try
            RaiseEvent Answer(GUID, line.GUID)
        Catch Ex As Exception
            VelroTo.Common.Log.General.WriteError("{0} - OnAnswer - {1}", Me.ToString, Ex.ToString)
        End Try
    End Sub

    Private Sub OnTransferFromDevice(ByVal callGuid As Guid)
        Try
            RaiseEvent TransferFromDevice(GUID, callGuid)
        Catch Ex As Exception
            VelroTo.Common.Log.General.WriteError("{0} - OnTransferFromDevice - {1}", Me.ToString, Ex.ToString)
        End Try
    End Sub

    Private Sub OnTransferFromLine(ByVal line As VirtualLine)
        Try
            RaiseEvent TransferFromLine(GUID, line.GUID)
        Catch Ex As Exception
            VelroTo.Common.Log.General.WriteError("{0} - OnTransferFromLine - {1}", Me.ToString, Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Carries only the session GUID, not the device GUID, and unlike the line commands has no
    ''' logging wrapper of its own.
    ''' </summary>
    Protected Overridable Sub OnDropCall(ByVal phoneCallSession As Guid)
        RaiseEvent DropCall(phoneCallSession)
    End Sub

    Protected Overridable Sub OnLockCall(ByVal phoneCallSession As Guid)
        RaiseEvent LockCall(phoneCallSession)

    End Sub

    ''' <summary>
    ''' Takes whichever session FirstSession yields and sends the same endpoint as both endpoint
    ''' arguments; at least one session has to be present, since FirstSession gives Nothing when the
    ''' dictionary is empty.
    ''' </summary>
    Private Sub OnReinvite(ByVal localAudioEndpoint As IPEndPoint)
        RaiseEvent ReinviteCall(Me, New CallAudioEventArgs(Me.FirstSession.PhonecallSessionGuid, localAudioEndpoint, localAudioEndpoint))
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property GUID() As Guid
        Get
            Return _GUID
        End Get
    End Property

    ''' <summary>
    ''' Outside conference mode a single session already counts as full. In conference mode with
    ''' MAXCALLS 3, three sessions give False and four give True.
    ''' </summary>
    Public ReadOnly Property HasMaxSessions() As Boolean
        Get
            If ConferenceMode Then
                Return _PhonecallSessions.Count > MAXCALLS
            Else
                Return _PhonecallSessions.Count > 0
            End If
        End Get
    End Property

    Public ReadOnly Property HasSession(ByVal callGuid As Guid) As Boolean
        Get
            Return _PhonecallSessions.ContainsKey(callGuid)
        End Get
    End Property

    Public ReadOnly Property PhonecallSessions() As Dictionary(Of Guid, PhonecallSession)
        Get
            Return _PhonecallSessions
        End Get
    End Property

    ''' <summary>
    ''' Returns whichever session the dictionary enumerates first, which is not tied to when the
    ''' call started; gives Nothing when there are no sessions.
    ''' </summary>
    Public ReadOnly Property FirstSession() As PhonecallSession
        Get
            For Each Session In _PhonecallSessions.Values
                Return Session
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Matches by reference, not by GUID, so it returns the very object passed in when it is held
    ''' here and Nothing otherwise.
    ''' </summary>
    Public Function GetSession(ByVal phonecall As PhonecallSession) As PhonecallSession

        Dim phonecallSession As PhonecallSession = Nothing

        If (_PhonecallSessions.Count > 0) Then
            For Each phonecallSessionTemp In _PhonecallSessions.Values
                If phonecallSessionTemp Is phonecall Then
                    phonecallSession = phonecallSessionTemp
                End If
            Next
        End If

        Return phonecallSession

    End Function

    Public ReadOnly Property ActiveColourFaderClosed() As Color
        Get
            Return _ActiveColourFaderClosed
        End Get
    End Property

    Public ReadOnly Property ActiveColourFaderOpen() As Color
        Get
            Return _ActiveColourFaderOpen
        End Get
    End Property

    ''' <summary>
    ''' Chooses between the two colours from the current fader state at the moment it is read.
    ''' </summary>
    Public ReadOnly Property ActiveColourCurrent() As Color
        Get
            If FaderClosed = True Then
                Return ActiveColourFaderClosed
            Else
                Return ActiveColourFaderOpen
            End If
        End Get
    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' The visual device is updated only when one is attached, but the event is raised either way.
    ''' </summary>
    Public Sub IsConnected(ByVal connectionState As Boolean)

        If (Me.VisualDevice IsNot Nothing) Then
            Me.VisualDevice.SetAvailabilty(connectionState)
        End If

        RaiseEvent DeviceConnectionStateChanged(Me, New DeviceConnectionStateChangedEventArgs(Me, connectionState))
    End Sub

    ''' <summary>
    ''' Every exception, including the limit check and a duplicate key from Dictionary.Add, is
    ''' caught and logged, so the caller never sees a failure and SessionAdded is simply not raised.
    ''' When setEstablished is set, a line already active or active_locked keeps its state, so a
    ''' locked line is not unlocked.
    ''' </summary>
    Public Sub AddSession(ByVal line As VirtualLine, ByVal setEstablished As Boolean, Optional ByVal localAudioEndpoint As IPEndPoint = Nothing)

        Try

            ' There can only be one session associated with the line
            ' Is sufficient to remove the call using the line as the reference
            ' This will then remove the call from any associated devices

            If (_PhonecallSessions.Count > MAXCALLS) Then
                Throw New InvalidOperationException("The device already has the maximum number of sessions associated with it")
            End If

            Log.General.WriteLine("AddSession")
            ' The line takes this device's current colour and GUID before any state change, so
            ' listeners reacting to the state change already see the new owner.
            line.SetActiveColour(ActiveColourCurrent, Me.GUID, Me.LocalDevice)
            ' '<Only set to active if the user control as not already intiated the "active" state change
            If (setEstablished = True) Then
                ' '<There is a bug here, the line is NOT set to established when activated, which leads to a phone call being dropped not being cleared down from the locked calls thing
                If line.State <> VirtualLine.LineState.active AndAlso
                    line.State <> VirtualLine.LineState.active_locked Then
                    ' sets the state of the line to active, this will raise a state changed event
                    line.State = VirtualLine.LineState.active
                    ' which will be listened to by the server app.
                End If
            End If

            ' Listen for a state changed to active on the PhonecallSession
            ' Handle marshall to main thread
            ' Keeps in collection for user control to use (don't think it actually uses it though)
            Me.SetPhonecallSessionHandlers(line.PhonecallSession, True)
            ' Stored under the session's own GUID, which is the key the RemoveSession overloads
            ' and HasSession look up.
            _PhonecallSessions.Add(line.PhonecallSession.PhonecallSessionGuid, line.PhonecallSession)
            ' Add to session collection, if we are in conference mode and have the maximum number of calls we should not be able to add them
            ' as the device should only be associated with the maximum number of phonecalls
            RaiseEvent SessionAdded(Me, New SessionAddedEventArgs(line.GUID, setEstablished, localAudioEndpoint, line.PhonecallSession.PhonecallSessionGuid))
        Catch ex As Exception

            Log.General.WriteError(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Adds or removes the same six handlers as a set; passing False when a session leaves stops it
    ''' from raising into this device afterwards.
    ''' </summary>
    Private Sub SetPhonecallSessionHandlers(ByVal session As PhonecallSession, ByVal handle As Boolean)

        If handle Then

            ' Both cancellation and ending route to RemoveSession, so sessions clear themselves
            ' out of the dictionary.
            AddHandler session.SessionCancelled, AddressOf PhonecallSession_SessionCancelled
            AddHandler session.SessionEnded, AddressOf PhonecallSession_SessionEnded
            AddHandler session.SessionEstablished, AddressOf PhonecallSession_SessionEstablished
            AddHandler session.SessionUnheld, AddressOf PhonecallSession_SessionUnheld
            AddHandler session.PhonecallPropertyChanged, AddressOf PhonecallSession_PhonecallPropertyChanged
            AddHandler session.SessionRemoteSDPBodyChanged, AddressOf PhonecallSession_RemoteSDPBodyChanged

        Else

            RemoveHandler session.SessionCancelled, AddressOf PhonecallSession_SessionCancelled
            RemoveHandler session.SessionEnded, AddressOf PhonecallSession_SessionEnded
            RemoveHandler session.SessionEstablished, AddressOf PhonecallSession_SessionEstablished
            RemoveHandler session.SessionUnheld, AddressOf PhonecallSession_SessionUnheld
            RemoveHandler session.PhonecallPropertyChanged, AddressOf PhonecallSession_PhonecallPropertyChanged
            RemoveHandler session.SessionRemoteSDPBodyChanged, AddressOf PhonecallSession_RemoteSDPBodyChanged

        End If

    End Sub

    ''' <summary>
    ''' Does nothing if the line's session is not held here. Otherwise it recolours the line as used
    ''' elsewhere with an empty owner GUID before unsubscribing and removing.
    ''' </summary>
    Public Sub RemoveSession(ByVal line As VirtualLine)

        Dim session As PhonecallSession = Nothing
        If _PhonecallSessions.TryGetValue(line.PhonecallSession.PhonecallSessionGuid, session) Then

            line.SetActiveColour(VisualLine.UsedElseWhereColour, Guid.Empty, Me.LocalDevice)
            Me.SetPhonecallSessionHandlers(session, False)
            _PhonecallSessions.Remove(session.PhonecallSessionGuid)
            RaiseEvent SessionRemoved(Me, New PhonecallSessionGuidEventArgs(session.PhonecallSessionGuid))

        End If

    End Sub

    ''' <summary>
    ''' Used by the session-ended and session-cancelled handlers; unlike the line overload it leaves
    ''' the line's colour alone.
    ''' </summary>
    Public Sub RemoveSession(ByVal sessionGuid As Guid)

        Dim session As PhonecallSession = Nothing
        If _PhonecallSessions.TryGetValue(sessionGuid, session) Then

            Me.SetPhonecallSessionHandlers(session, False)
            _PhonecallSessions.Remove(session.PhonecallSessionGuid)
            RaiseEvent SessionRemoved(Me, New PhonecallSessionGuidEventArgs(session.PhonecallSessionGuid))

        End If

    End Sub

#End Region

#Region "PhonecallSession events"

    Private Sub PhonecallSession_PhonecallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs)
        RaiseEvent PhonecallPropertyChanged(Me, e)
    End Sub

    Private Sub PhonecallSession_SessionCancelled(ByVal sender As Object, ByVal e As EventArgs)
        RemoveSession(CType(sender, PhonecallSession).PhonecallSessionGuid)
    End Sub

    Private Sub PhonecallSession_SessionEnded(ByVal sender As Object, ByVal e As EventArgs)
        RemoveSession(CType(sender, PhonecallSession).PhonecallSessionGuid)
    End Sub

    Private Sub PhonecallSession_SessionEstablished(ByVal sender As Object, ByVal e As EventArgs)
        OnSessionEstablished(CType(sender, PhonecallSession))
    End Sub

    ''' <summary>
    ''' Public so code outside the session's own event can announce an established call with the
    ''' same event.
    ''' </summary>
    Public Sub OnSessionEstablished(ByVal session As PhonecallSession)
        RaiseEvent SessionEstablished(Me, New PhonecallSessionGuidEventArgs(session.PhonecallSessionGuid))
    End Sub

    Private Sub PhonecallSession_SessionUnheld(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent SessionUnheld(Me, New PhonecallSessionGuidEventArgs(CType(sender, PhonecallSession).PhonecallSessionGuid))
    End Sub

    ''' <summary>
    ''' Only the session GUID is forwarded; listeners read the new SDP from the session itself.
    ''' </summary>
    Private Sub PhonecallSession_RemoteSDPBodyChanged(ByVal sender As Object, ByVal e As SDPBodyEventArgs)

        Dim phonecallSession As PhonecallSession = CType(sender, PhonecallSession)

        RaiseEvent SessionRemoteSDPBodyChanged(Me, New PhonecallSessionGuidEventArgs(phonecallSession.PhonecallSessionGuid))

    End Sub

#End Region

#Region "Properties"

    Public Property OwnerId() As Guid
        Get
            Return _OwnerGuid
        End Get
        Set(value As Guid)
            _OwnerGuid = value
        End Set
    End Property

    Public ReadOnly Property OwnerIndex() As Integer
        Get
            Return _OwnerIndex
        End Get
    End Property

    ''' <summary>
    ''' Index 0 always gives "H"; otherwise the index maps to a letter with 64 + index, so 1 gives
    ''' "A" and 3 gives "C". For a device owned by another client outside the XScreen flavour the
    ''' display prefix is put first, so prefix "V" with index 2 gives "VB".
    ''' </summary>
    Public ReadOnly Property DeviceTitle() As String
        Get
            If OwnerIndex = 0 Then Return "H"
            If OwnerId = Globals.ClientGuid Then
                Return ChrW(64 + OwnerIndex)
            Else
                If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                    Return ChrW(64 + OwnerIndex)
                Else
                    Return _DisplayPrefix & ChrW(64 + OwnerIndex)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter raises the event with the forwarding flag True and the device GUID as sender,
    ''' even when the value does not change.
    ''' </summary>
    Public Property ConferenceMode() As Boolean
        Get
            Return _ConferenceMode
        End Get
        Set(ByVal value As Boolean)
            _ConferenceMode = value
            RaiseEvent ConferenceModeChanged(Me._GUID, New ConferenceModeEventArgs(True, _ConferenceMode))
        End Set
    End Property

    ' Sets the conference mode, without raising an event to be forwarded to the server, when forwarding
    ' to the clients
    Public Sub SetConferenceModeWithoutForwarding(ByVal value As Boolean)
        ' Same state change, but the flag is False and the device itself is the sender, so
        ' handlers can tell it apart from a locally made change.
        _ConferenceMode = value
        RaiseEvent ConferenceModeChanged(Me, New ConferenceModeEventArgs(False, _ConferenceMode))
    End Sub

    Public Property LocalDevice() As Boolean
        Get
            Return _LocalDevice
        End Get
        Set(ByVal value As Boolean)
            _LocalDevice = value
        End Set
    End Property

    Public Property LocalHardwareDevice() As Boolean
        Get
            Return _LocalHardwareDevice
        End Get
        Set(ByVal value As Boolean)
            _LocalHardwareDevice = value
        End Set
    End Property

    Public Property LocalCommands() As Boolean
        Get
            Return _LocalCommands
        End Get
        Set(ByVal value As Boolean)
            _LocalCommands = value
        End Set
    End Property

    Public Property DialResultHandler() As CallProvider.DialResultDelegate
        Get
            Return _DialResult
        End Get
        Set(ByVal value As CallProvider.DialResultDelegate)
            _DialResult = value
        End Set
    End Property

    Public Property Handset() As Boolean
        Get
            Return _Handset
        End Get
        Set(ByVal value As Boolean)
            _Handset = value
        End Set
    End Property

    Public Property VisualDevice() As VisualDevice
        Get
            Return _VisualDevice
        End Get
        Set(ByVal value As VisualDevice)
            _VisualDevice = value
        End Set
    End Property

#End Region

#Region "Digital XScreen Handling Hacks"
    ''' <summary>
    ''' Does nothing here; it is Overridable so a subclass can supply the action.
    ''' </summary>
    Public Overridable Sub LocalPark()
    End Sub

    Public Overridable Sub LocalDrop()
    End Sub

    Public Overridable Sub LocalSendDTMF(ByVal key As Char, ByVal line As Integer)

    End Sub
#End Region

#Region " FADER SUPPORT "

    ''' <summary>
    ''' Raises FaderStateChanged on every assignment, even an unchanged one. Lines coloured earlier
    ''' by AddSession keep their colour, since ActiveColourCurrent is only read when a session is
    ''' added.
    ''' </summary>
    Public Property FaderClosed() As Boolean
        Get
            Return _FaderClosed

        End Get
        Set(ByVal value As Boolean)

            _FaderClosed = value
            RaiseEvent FaderStateChanged(Me, New FaderStateChangedEventArgs(_FaderClosed))
        End Set
    End Property

    Public Event FaderStateChanged As EventHandler(Of FaderStateChangedEventArgs)

#End Region

    Public Event CallRecordingAvailable As EventHandler(Of CallRecordingEventArgs)
    Public Event CallRecordingDownloaded()

    ''' <summary>
    ''' Sends the digit once to every held session, using each session's line number; with no
    ''' sessions nothing is sent, and CallProvider has to be set first.
    ''' </summary>
    Public Sub OnDTMF(ByVal digit As Char)
        For Each session In _PhonecallSessions.Values
            Me.CallProvider.SendDTMF(digit, session.LineNumber, Me)
        Next

    End Sub

End Class
