' Defines serializable messages that pair an EventArgs payload with a type code. A base class
' holds an object Guid and the payload, and three subclasses each add a nested MethodType enum
' naming the event. StoCEvents always uses Guid.Empty, while line and device commands carry a
' specific Guid. Each ToString builds a one-line text of the Guid, type and payload.
Imports PhoneBOX.Audio


#Region "Base"

<System.SerializableAttribute()> _
Public Class StoCBaseCommand
    ''' <summary>
    ''' This is Guid.Empty for every StoCEvents instance, so it only tells line and device commands
    ''' apart.
    ''' </summary>
    Public ReadOnly ObjectGuid As Guid
    ''' <summary>
    ''' The payload is typed only as EventArgs, so a cast is needed to read its data. Its runtime
    ''' class must itself be serializable for the whole command to serialize.
    ''' </summary>
    Public ReadOnly e As EventArgs

    Public Sub New(ByVal objectGuid As Guid, ByVal e As EventArgs)
        Me.ObjectGuid = objectGuid
        Me.e = e
    End Sub

End Class

#End Region

#Region "Events"

<System.SerializableAttribute()> _
Public Class StoCEvents
    Inherits StoCBaseCommand
    Public ReadOnly Type As MethodType

    Public Sub New(ByVal type As MethodType, ByVal e As EventArgs)
        MyBase.New(Guid.Empty, e)
        Me.Type = type
    End Sub
    ''' <summary>
    ''' Members have no explicit values, so they number from 0 in declaration order, for example
    ''' CallProviderDirectory is 14. Inserting or reordering members shifts the serialized values of
    ''' later ones.
    ''' </summary>
    <System.SerializableAttribute()> _
    Public Enum MethodType
        Connected
        KeepAlive
        KeepAliveResponse

        AcceptCallsChanged
        ChatReceived

        LineAdded
        LinesCleared


        CallLogEntry
        DirectoryEntry

        DeviceAdded
        ServerDisconnect
        AllBuddiesInUse
        AllLinesSent
        SendLinesAndDevicesComplete
        CallProviderDirectory
    End Enum

    Public Overrides Function ToString() As String
        ' A Nothing payload formats as an empty string. Args classes without a ToString override
        ' print their type name.
        Return String.Format("StoCEvents - {0} - {1}", Me.Type, Me.e)
    End Function

End Class

#End Region


#Region "Object Commands"

<System.SerializableAttribute()> _
Public Class StoCLineCommand
    Inherits StoCBaseCommand
    Public ReadOnly Type As MethodType

    Public Sub New(ByVal objectGuid As Guid, ByVal type As MethodType, ByVal e As EventArgs)
        MyBase.New(objectGuid, e)
        Me.Type = type
    End Sub
    ''' <summary>
    ''' This enum is separate from StoCEvents.MethodType, so AcceptCallsChanged is 9 here but 3
    ''' there.
    ''' </summary>
    <System.SerializableAttribute()> _
    Public Enum MethodType
        SessionAdded
        SessionRemoving
        SessionEstablished
        StateChanged
        LocalSDPBodyChanged
        RemoteSDPBodyChanged
        LocalAudioEndpointChanged

        ProviderStatus
        PhonecallPropertyChanged
        AcceptCallsChanged

    End Enum

    Public Overrides Function ToString() As String
        Return String.Format("StoCLineCommand - {0} - {1} - {2}", Me.ObjectGuid, Me.Type, Me.e)
    End Function

End Class

<System.SerializableAttribute()> _
Public Class StoCDeviceCommand
    Inherits StoCBaseCommand
    Public ReadOnly Type As MethodType

    Public Sub New(ByVal objectGuid As Guid, ByVal type As MethodType, ByVal e As EventArgs)
        MyBase.New(objectGuid, e)
        Me.Type = type
    End Sub

    ''' <summary>
    ''' Values run from SessionAdded = 0 to DeviceConnectionStateChanged = 16, and any new member
    ''' should be added at the end to keep existing numbers.
    ''' </summary>
    <System.SerializableAttribute()> _
    Public Enum MethodType
        SessionAdded
        SessionRemoved

        ClientDeviceDial
        ClientDeviceUnhold
        ClientDeviceAnswer
        ClientDeviceAnswerNext
        ClientDeviceTransferFromLine
        ClientDeviceReinviteCall

        DialResult
        FaderStateChanged

        CallRecordingAvailable
        RecordingNotAvailable
        RecordedAudioPart

        StartVoipAudio
        StopVoipAudio

        ConferenceModeChanged
        DeviceConnectionStateChanged
    End Enum

    Public Overrides Function ToString() As String
        Return String.Format("StoCDeviceCommand - {0} - {1} - {2}", Me.ObjectGuid, Me.Type, Me.e)
    End Function

End Class

#End Region
