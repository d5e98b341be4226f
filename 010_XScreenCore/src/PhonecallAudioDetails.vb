' Serializable, fixed snapshot of a call's audio session that satisfies ISession without a live
' call behind it. The constructor takes the session Guid, call record Guid, both SDP bodies, local
' audio endpoint, received flag and jitter, and the properties return them unchanged. Only
' LocalAudioEndpoint can be changed later, and its setter just stores the value without raising
' anything or logging.
Imports PhoneBOX.Audio

<Serializable()> _
Public Class PhonecallAudioDetails
    Implements ISession

#Region " Events "

    Public Event SessionCancelled As EventHandler Implements ISession.SessionCancelled
    Public Event SessionEnded As EventHandler Implements ISession.SessionEnded
    Public Event SessionUnheld As EventHandler Implements ISession.SessionUnheld

#End Region

#Region " Variables "
    Private _Guid, _RecordGuid As Guid
    ''' <summary>
    ''' Raw SDP text as given; RemoteAudioDetails and LocalAudioDetails expose these without
    ''' parsing.
    ''' </summary>
    Private _RemoteSDPBody, _LocalSDPBody As String
    Private _LocalAudioEndpoint As Net.IPEndPoint
    Private _Received As Boolean
    Private _Jitter As TimeSpan
#End Region '  "Variables "

    ''' <param name="guid">The guid is the session guid. It is used to identify the 
    ''' relationship between the box call and the audio details.</param>
    ''' <param name="recordGuid">The guid for the call record, that is stored on the box and the server</param>
    Public Sub New(ByVal guid As Guid, ByVal recordGuid As Guid, ByVal remoteSdp As String, ByVal localSdp As String, ByVal localAudioEndpoint As Net.IPEndPoint, ByVal received As Boolean, ByVal jitter As TimeSpan)
        _Guid = guid
        _RecordGuid = recordGuid
        _RemoteSDPBody = remoteSdp
        _LocalSDPBody = localSdp
        _LocalAudioEndpoint = localAudioEndpoint
        _Received = received
        _Jitter = jitter
    End Sub

    Public ReadOnly Property Received() As Boolean Implements PhoneBOX.Audio.ISession.Received
        Get
            Return _Received
        End Get
    End Property

    ''' <summary>
    ''' Returns the jitter passed to the constructor, whereas PhonecallSession asks its derived
    ''' class for it.
    ''' </summary>
    Public ReadOnly Property Jitter() As TimeSpan Implements PhoneBOX.Audio.ISession.Jitter
        Get
            Return _Jitter
        End Get
    End Property

    ''' <summary>
    ''' Settable so the endpoint can be replaced after construction; unlike PhonecallSession's
    ''' setter, no change event is raised and nothing is logged.
    ''' </summary>
    Public Property LocalAudioEndpoint() As Net.IPEndPoint Implements PhoneBOX.Audio.ISession.LocalAudioEndpoint
        Get
            Return _LocalAudioEndpoint
        End Get
        Set(ByVal value As Net.IPEndPoint)
            _LocalAudioEndpoint = value
        End Set
    End Property

    Public ReadOnly Property LocalAudioDetails() As String
        Get
            Return _LocalSDPBody
        End Get
    End Property

    ''' <summary>
    ''' The call record Guid, not the session Guid; the two come from separate constructor arguments
    ''' and are never checked against each other.
    ''' </summary>
    Public ReadOnly Property PhonecallRecordGuid() As System.Guid Implements PhoneBOX.Audio.ISession.PhonecallRecordGuid
        Get
            Return _RecordGuid
        End Get
    End Property

    Public ReadOnly Property PhonecallSessionGuid() As System.Guid Implements PhoneBOX.Audio.ISession.PhonecallSessionGuid
        Get
            Return _Guid
        End Get
    End Property

    Public ReadOnly Property RemoteAudioDetails() As String
        Get
            Return _RemoteSDPBody
        End Get
    End Property
End Class
