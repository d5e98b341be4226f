' Defines the event-argument classes that carry call, line, device, directory, call-log,
' recording, chat and provider-status notifications between parts of the program, and one
' exception type. Each constructor stores its arguments in private or read-only fields, and
' properties return them unchanged. Settable members are NotifyServer,
' DownloadAudioEventArgs.CallRecordingEventArgs and the auto-properties of
' DeviceConnectionStateChangedEventArgs. Lists, arrays and dictionaries are kept by reference, so
' the sender and every handler share one instance. Classes marked Serializable can only be
' serialized when the types of all their fields are serializable too.
Imports System.Net

#Region " Event Args "
''' <summary>
''' Wraps a mouse event so handlers also get the phone call session under the pointer. It derives
''' from MouseEventArgs and is not marked Serializable.
''' </summary>
Public Class PhonecallMouseEventArgs
    Inherits MouseEventArgs

    Private _Phonecall As PhonecallSession
    Public ReadOnly Property Phonecall() As PhonecallSession
        Get
            Return _Phonecall
        End Get
    End Property

    Public Sub New(ByVal phonecall As PhonecallSession, ByVal e As MouseEventArgs)
        ' Copies button, click count, coordinates and wheel delta from the original event, so the
        ' base members match the event being forwarded.
        MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        _Phonecall = phonecall
    End Sub
End Class

''' <summary>
''' Carries a block of address book entries together with the directory's name and its level path.
''' </summary>
<Serializable()> Public Class CallProviderDirectoryEventArgs
    Inherits EventArgs

    Private _directory As List(Of CallProviderAddressBookEntry)
    Private _directoryName As String
    Private _directoryLevels As String()

    ''' <summary>
    ''' The list and array are stored as given, so later changes the caller makes to them show
    ''' through Directory and DirectoryLevels.
    ''' </summary>
    Public Sub New(ByVal directory As List(Of CallProviderAddressBookEntry), ByVal directoryName As String, ByVal directoryLevels As String())
        _directory = directory
        _directoryName = directoryName
        _directoryLevels = directoryLevels
    End Sub

    Public ReadOnly Property Directory() As List(Of CallProviderAddressBookEntry)
        Get
            Return _directory
        End Get
    End Property

    Public ReadOnly Property DirectoryName() As String
        Get
            Return _directoryName
        End Get
    End Property

    Public ReadOnly Property DirectoryLevels() As String()
        Get
            Return _directoryLevels
        End Get
    End Property
End Class


''' <summary>
''' Describes one change to a call provider directory entry: a created, updated or deleted entry, or
''' a deletion known only by its id.
''' </summary>
<Serializable()> Public Class CallProviderDirectoryChangedEventArgs
    Inherits EventArgs

    Public Enum CallProviderDirectoryChangeType
        Create
        Update
        Delete
    End Enum

    Private _entry As CallProviderAddressBookEntry
    Private _reason As CallProviderDirectoryChangeType
    Private _id As Int32

    ''' <summary>
    ''' Used when the whole entry is known, for any reason. Id stays at its default of 0 here, so
    ''' handlers should read Entry.
    ''' </summary>
    Public Sub New(ByVal entry As CallProviderAddressBookEntry, ByVal reason As CallProviderDirectoryChangeType)
        _entry = entry
        _reason = reason
    End Sub

    ''' <summary>
    ''' Delete-by-id form: Reason is forced to Delete and Entry stays Nothing, so handlers must
    ''' check which of Entry or Id is set before using them.
    ''' </summary>
    Public Sub New(ByVal id As Int32)
        _id = id
        _reason = CallProviderDirectoryChangeType.Delete
    End Sub

    Public ReadOnly Property Reason() As CallProviderDirectoryChangeType
        Get
            Return _reason
        End Get
    End Property

    Public ReadOnly Property Entry() As CallProviderAddressBookEntry
        Get
            Return _entry
        End Get
    End Property

    Public ReadOnly Property Id() As Int32
        Get
            Return _id
        End Get
    End Property

End Class

''' <summary>
''' Reports that a directory entry was added, modified or removed, and whether it belongs to the
''' database directory or the call provider directory.
''' </summary>
<Serializable()> Public Class DirectoryEntryEventArgs
    Inherits EventArgs

    Public Enum Change
        added
        modified
        removed
    End Enum

    Public Enum DirectoryType
        Database
        CallProvider
    End Enum

    Private _entryGuid As Guid
    Private _change As Change
    Private _sendingGuid As Guid
    Private _directory As DirectoryType


    ''' <summary>
    ''' SendingGuid identifies the originator, kept apart from the entry's own id so that each
    ''' travels with the notification.
    ''' </summary>
    Public Sub New(ByVal entryGuid As Guid, ByVal sendingGuid As Guid, ByVal change As Change, ByVal directory As DirectoryType)
        _entryGuid = entryGuid
        _change = change
        _sendingGuid = sendingGuid
        _directory = directory
    End Sub

    Public ReadOnly Property EntryGuid() As Guid
        Get
            Return _entryGuid
        End Get
    End Property

    Public ReadOnly Property EntryChange() As Change
        Get
            Return _change
        End Get
    End Property

    Public ReadOnly Property SendingGuid() As Guid
        Get
            Return _sendingGuid
        End Get
    End Property

    Public ReadOnly Property Directory() As DirectoryType
        Get
            Return _directory
        End Get
    End Property

End Class

''' <summary>
''' Reports a change to a logged call: either a whole-call change, or a single property set to a new
''' value.
''' </summary>
<Serializable()> Public Class CallLogEventArgs
    Inherits EventArgs

    Public Enum Change
        added
        modified
        removed
        ''' <summary>
        ''' Remove and Disconnected take the same underlying value as added (0), so comparisons and
        ''' Select Case cannot tell the three apart.
        ''' </summary>
        Remove = added
        Disconnected = added
    End Enum

    ''' <summary>
    ''' Names the call property that the property-change constructor updates. PropertyValue is typed
    ''' Object, so handlers cast it according to this value.
    ''' </summary>
    Public Enum PropertyType
        Name
        Location
        Number
        Point
        AlertLevel
        Category
        Screened
        Rating
        PostalAddress
        PrizeDetails
        Gender
        Age
        ScreenedButtonEnabled
        AgeCategory
        AllowScreening
        Hold
    End Enum

    Private _DbCallGuid As Guid
    Private _Change As Change
    Private _SendingGuid As Guid
    Private _PropertyName As PropertyType
    Private _PropertyValue As Object
    ''' <summary>
    ''' Starts as True on every instance. It is the only settable member here, so a handler can
    ''' change it after construction.
    ''' </summary>
    Public Property NotifyServer() As Boolean = True

    ''' <summary>
    ''' Whole-call form: PropertyName keeps its default, Name (0), and PropertyValue stays Nothing,
    ''' so a Name change and a whole-call change look alike unless EntryChange is checked.
    ''' </summary>
    Public Sub New(ByVal callGuid As Guid, ByVal sendingGuid As Guid, ByVal change As Change)
        _DbCallGuid = callGuid
        _Change = change
        _SendingGuid = sendingGuid
    End Sub

    Public Sub New(ByVal callGuid As Guid, ByVal sendingGuid As Guid, ByVal propertyName As PropertyType, ByVal propertyValue As Object)
        _DbCallGuid = callGuid
        ' Every property update is reported as modified, whatever the property.
        _Change = Change.modified
        _SendingGuid = sendingGuid
        _PropertyName = propertyName
        _PropertyValue = propertyValue
    End Sub

    Public ReadOnly Property DbCallGuid() As Guid
        Get
            Return _DbCallGuid
        End Get
    End Property

    Public ReadOnly Property EntryChange() As Change
        Get
            Return _Change
        End Get
    End Property

    Public ReadOnly Property PropertyName() As PropertyType
        Get
            Return _PropertyName
        End Get
    End Property

    Public ReadOnly Property PropertyValue() As Object
        Get
            Return _PropertyValue
        End Get
    End Property

    Public ReadOnly Property SendingGuid() As Guid
        Get
            Return _SendingGuid
        End Get
    End Property
End Class

''' <summary>
''' Pairs a button descriptor of unspecified type with an on/off state. Receivers cast ButtonInfo to
''' the type they expect.
''' </summary>
<Serializable()> Public Class ButtonStateChangedEventArgs
    Inherits EventArgs
    Private _ButtonInfo As Object
    Private _State As Boolean

    Public Sub New(ByVal buttonInfo As Object, ByVal state As Boolean)
        _ButtonInfo = buttonInfo
        _State = state
    End Sub

    Public ReadOnly Property ButtonInfo() As Object
        Get
            Return _ButtonInfo
        End Get
    End Property

    Public ReadOnly Property State() As Boolean
        Get
            Return _State
        End Get
    End Property
End Class

''' <summary>
''' Reports a virtual line's new state together with the colour to display and the Guid of the
''' device now active on the line.
''' </summary>
<Serializable()> Public Class VirtualLineStateChangeEventArgs
    Inherits EventArgs

    Private _NewState As VirtualLine.LineState
    Private _ActiveColour As Drawing.Color
    Private _ActiveDevice As Guid

    Public Sub New(ByVal newState As VirtualLine.LineState, ByVal activeColour As Drawing.Color, ByVal activeDevice As Guid)
        _NewState = newState
        _ActiveColour = activeColour
        _ActiveDevice = activeDevice
    End Sub

    Public ReadOnly Property NewState() As VirtualLine.LineState
        Get
            Return _NewState
        End Get
    End Property

    Public ReadOnly Property ActiveColour() As Drawing.Color
        Get
            Return _ActiveColour
        End Get
    End Property

    Public ReadOnly Property ActiveDevice() As Guid
        Get
            Return _ActiveDevice
        End Get
    End Property

End Class

''' <summary>
''' Passes a single phone call record to handlers.
''' </summary>
<Serializable()> Public Class PhonecallEventArgs
    Inherits EventArgs

    Private _Phonecall As PhonecallRecord

    Public Sub New(ByVal phonecall As PhonecallRecord)
        _Phonecall = phonecall
    End Sub

    Public ReadOnly Property Phonecall() As PhonecallRecord
        Get
            Return _Phonecall
        End Get
    End Property

End Class

''' <summary>
''' Links a virtual line to the phone call session involved in the event.
''' </summary>
<Serializable()> Public Class LineEventArgs
    Inherits EventArgs

    Private _VirtualLine As VirtualLine
    Private _Session As PhonecallSession

    Public Sub New(ByVal virtualLine As VirtualLine, ByVal session As PhonecallSession)
        _VirtualLine = virtualLine
        _Session = session
    End Sub

    Public ReadOnly Property VirtualLine() As VirtualLine
        Get
            Return _VirtualLine
        End Get
    End Property

    Public ReadOnly Property Session() As PhonecallSession
        Get
            Return _Session
        End Get
    End Property

End Class

''' <summary>
''' Carries a virtual device, its sessions keyed by Guid, and a visibility flag.
''' </summary>
<Serializable()> Public Class DeviceEventArgs
    Inherits EventArgs

    Private _VirtualDevice As VirtualDevice
    Private _Sessions As Dictionary(Of Guid, PhonecallSession)
    Private _Visible As Boolean


    Public Sub New(ByVal device As VirtualDevice, ByVal sessions As Dictionary(Of Guid, PhonecallSession), ByVal visible As Boolean)
        _VirtualDevice = device
        ' The dictionary is shared rather than copied, so handlers see later additions and
        ' removals made by the owner.
        _Sessions = sessions
        _Visible = visible
    End Sub

    Public ReadOnly Property VirtualDevice() As VirtualDevice
        Get
            Return _VirtualDevice
        End Get
    End Property

    Public ReadOnly Property Sessions() As Dictionary(Of Guid, PhonecallSession)
        Get
            Return _Sessions
        End Get
    End Property

    Public ReadOnly Property Visible() As Boolean
        Get
            Return _Visible
        End Get
    End Property
End Class

''' <summary>
''' Identifies a phone call session by Guid alone, for events where the session object itself is not
''' passed.
''' </summary>
<Serializable()> Public Class PhonecallSessionGuidEventArgs
    Inherits EventArgs

    Private _SessionGuid As Guid

    Public Sub New(ByVal sessionGuid As Guid)
        _SessionGuid = sessionGuid
    End Sub

    Public ReadOnly Property SessionGuid() As Guid
        Get
            Return _SessionGuid
        End Get
    End Property
End Class

''' <summary>
''' Carries the caller line identity string to use for dialing, as a public read-only field set once
''' here.
''' </summary>
<Serializable()> Public Class SetDialingCliEventArgs
    Inherits EventArgs

    Public ReadOnly Cli As String

    Public Sub New(ByVal cli As String)
        Me.Cli = cli
    End Sub
End Class

''' <summary>
''' Wraps a SIP session for events. It is not marked Serializable.
''' </summary>
Public Class SIPSessionEventArgs
    Inherits EventArgs

    Private _Session As VelroTo.SIP.SIPSession

    Public Sub New(ByVal session As VelroTo.SIP.SIPSession)
        _Session = session
    End Sub

    Public ReadOnly Property Session() As VelroTo.SIP.SIPSession
        Get
            ' In VB, assigning to the property name inside its getter sets the return value, so
            ' this behaves like Return _Session.
            Session = _Session
        End Get
    End Property
End Class

''' <summary>
''' Carries the SIP provider status together with the text to show while idle.
''' </summary>
<Serializable()> Public Class ProviderStatusChangedEventArgs
    Inherits EventArgs

    Private _ProviderStatus As Service.SipStatus
    Private _IdleText As String

    Public Sub New(ByVal status As Service.SipStatus, ByVal idleText As String)
        _ProviderStatus = status
        _IdleText = idleText
    End Sub

    Public ReadOnly Property ProviderStatus() As Service.SipStatus
        Get
            Return _ProviderStatus
        End Get
    End Property

    Public ReadOnly Property IdleText() As String
        Get
            Return _IdleText
        End Get
    End Property
End Class

''' <summary>
''' Announces a session added to a virtual line, with the local audio endpoint and the call's Guid.
''' </summary>
<Serializable()> Public Class SessionAddedEventArgs
    Inherits EventArgs

    Private _VirtualLine As Guid
    Private _SetEstablished As Boolean
    Private _localAudioEndpoint As IPEndPoint
    Private _CallGuid As Guid

    ''' <summary>
    ''' setEstablished tells the receiver whether the new session should be treated as already
    ''' established.
    ''' </summary>
    Public Sub New(ByVal virtualLineGuid As Guid, ByVal setEstablished As Boolean, ByVal localAudioEndpoint As IPEndPoint, ByVal callGuid As Guid)
        _VirtualLine = virtualLineGuid
        _SetEstablished = setEstablished
        _localAudioEndpoint = localAudioEndpoint
        _CallGuid = callGuid
    End Sub


    Public ReadOnly Property VirtualLineGuid() As Guid
        Get
            Return _VirtualLine
        End Get
    End Property

    Public ReadOnly Property SetEstablished() As Boolean
        Get
            Return _SetEstablished
        End Get
    End Property

    Public ReadOnly Property localAudioEndpoint() As IPEndPoint
        Get
            Return _localAudioEndpoint
        End Get
    End Property

    Public ReadOnly Property CallGuid() As Guid
        Get
            Return _CallGuid
        End Get
    End Property
End Class

''' <summary>
''' Wraps an audio recording notification with the ids of the call, the recording and the device.
''' </summary>
<Serializable()> Public Class CallRecordingEventArgs
    Inherits EventArgs

    Private _CallGuid As Guid
    Private _RecordingGuid As Guid
    Private _DeviceGuid As Guid
    Private _AudioRecordingEventArgs As PhoneBOX.Audio.RecordingAvailableEventArgs
    Public Sub New(ByVal callGuid As Guid, ByVal recordingGuid As Guid, ByVal deviceGuid As Guid, ByVal audioRecordingEventArgs As PhoneBOX.Audio.RecordingAvailableEventArgs)
        _CallGuid = callGuid
        _RecordingGuid = recordingGuid
        _DeviceGuid = deviceGuid
        _AudioRecordingEventArgs = audioRecordingEventArgs
    End Sub

    ''' <summary>
    ''' Gets the call id
    ''' </summary>
    Public ReadOnly Property CallGuid() As Guid
        Get
            Return _CallGuid
        End Get
    End Property

    ''' <summary>
    ''' Gets the recording id
    ''' </summary>
    Public ReadOnly Property RecordingGuid() As Guid
        Get
            Return _RecordingGuid
        End Get
    End Property

    ''' <summary>
    ''' Gets the Device guid
    ''' </summary>
    Public ReadOnly Property DeviceGuid() As Guid
        Get
            Return _DeviceGuid
        End Get
    End Property

    Public ReadOnly Property AudioRecordingEventArgs() As PhoneBOX.Audio.RecordingAvailableEventArgs
        Get
            Return _AudioRecordingEventArgs
        End Get
    End Property
End Class

''' <summary>
''' Requests the audio of one recording. The recording Guid is fixed at construction, and the
''' matching recording details can be attached later.
''' </summary>
<Serializable()> Public Class DownloadAudioEventArgs
    Inherits EventArgs

    Public ReadOnly RecordingGuid As Guid
    Private _CallRecordingEventArgs As CallRecordingEventArgs
    ''' <summary>
    ''' Stays Nothing until a caller assigns it, so readers must check for Nothing first.
    ''' </summary>
    Public Property CallRecordingEventArgs() As CallRecordingEventArgs
        Get
            Return _CallRecordingEventArgs
        End Get
        Set(ByVal value As CallRecordingEventArgs)
            _CallRecordingEventArgs = value
        End Set
    End Property
    Public Sub New(ByVal recordingGuid As Guid)
        Me.RecordingGuid = recordingGuid
    End Sub

End Class

''' <summary>
''' Carries one chunk of a recording's audio. Part gives this chunk's position and Parts the total
''' count, so a receiver can tell when every chunk has arrived.
''' </summary>
<Serializable()> Public Class RecordedAudioPartEventArgs
    Inherits EventArgs

    Public ReadOnly RecordingGuid As Guid
    Public ReadOnly Part As Integer
    Public ReadOnly Parts As Integer
    ''' <summary>
    ''' Data is a public read-only field, but only the array reference is read-only, so its bytes
    ''' can still be changed.
    ''' </summary>
    Public ReadOnly Data As Byte()

    Public Sub New(ByVal recordingGuid As Guid, ByVal part As Integer, ByVal parts As Integer, ByVal data As Byte())
        Me.RecordingGuid = recordingGuid
        Me.Part = part
        Me.Parts = parts
        Me.Data = data
    End Sub

End Class

''' <summary>
''' Reports that a virtual device has connected or disconnected.
''' </summary>
<Serializable()> Public Class DeviceConnectionStateChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal sender As VirtualDevice, ByVal isConnectedState As Boolean)
        Me.Device = sender
        Me.IsConnected = isConnectedState
    End Sub

    ''' <summary>
    ''' Auto-properties with public setters, so handlers can change the values after construction.
    ''' </summary>
    Public Property Device() As VirtualDevice

    Public Property IsConnected() As Boolean

End Class

#End Region

#Region "EXCEPTIONS"

''' <summary>
''' Exception for call provider failures, offering the parameterless and message constructors of
''' Exception.
''' </summary>
Public Class CallProviderException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

#End Region

''' <summary>
''' Reports the outcome of a dial attempt: the number dialled, whether it succeeded, and the
''' response text. It is not marked Serializable.
''' </summary>
Public Class DialFailedEventArgs
    Inherits EventArgs

    Public ReadOnly Number As String
    Public ReadOnly Success As Boolean
    Public ReadOnly Response As String

    Public Sub New(ByVal number As String, ByVal success As Boolean, ByVal response As String)
        Me.Number = number
        Me.Success = success
        Me.Response = response
    End Sub
End Class

''' <summary>
''' Carries one chat message: its Guid, the sender, a display name and the text.
''' </summary>
<Serializable()> Public Class ChatEventArgs
    Inherits EventArgs

    Private _Guid As Guid
    Private _Sender As String
    Private _Name As String
    Private _Text As String

    Public Sub New(ByVal guid As Guid, ByVal sender As String, ByVal name As String, ByVal text As String)
        _Guid = guid
        _Sender = sender
        _Name = name
        _Text = text
    End Sub

    Public ReadOnly Property Guid() As Guid
        Get
            Return _Guid
        End Get
    End Property

    Public ReadOnly Property Sender() As String
        Get
            Return _Sender
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _Text
        End Get
    End Property

End Class
