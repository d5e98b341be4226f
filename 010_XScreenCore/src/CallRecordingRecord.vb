''' <summary>
''' Serializable data holder describing one recording of a call: the call's Guid, the recording's
''' own Guid, when it was made, its length, bit rate, sample rate, channel count and whether it has
''' been downloaded. The constructor fills every field, and each property reads or overwrites one
''' field with no validation, so any value, including negative numbers, is stored as given.
''' </summary>
<Serializable()> _
Public Class CallRecordingRecord

#Region " Variables "
    Private _CallGuid As Guid
    ''' <summary>
    ''' Identifies the recording itself; several records with different recording Guids can carry
    ''' the same call Guid, as PhonecallRecord keeps a list of them per call.
    ''' </summary>
    Private _RecordingGuid As Guid
    Private _RecordingTime As DateTime
    Private _RecordingLength As Integer
    Private _BitRate As Integer
    ''' <summary>
    ''' Held as Long, unlike the Integer bit rate and channel count, so the constructor and property
    ''' take a 64-bit value.
    ''' </summary>
    Private _SampleRate As Long
    Private _Channels As Integer
    ''' <summary>
    ''' Plain flag; after construction only the Downloaded setter changes it.
    ''' </summary>
    Private _Downloaded As Boolean
#End Region

    Public Sub New(ByVal callGuid As Guid, ByVal recordingGuid As Guid, ByVal recordingTime As DateTime, ByVal recordingLength As Integer, ByVal bitRate As Integer, ByVal sampleRate As Long, ByVal channels As Integer, ByVal downloaded As Boolean)
        _CallGuid = callGuid
        _RecordingGuid = recordingGuid
        _RecordingTime = recordingTime
        _RecordingLength = recordingLength
        _BitRate = bitRate
        _SampleRate = sampleRate
        _Channels = channels
        _Downloaded = downloaded
    End Sub

#Region " Properties "
    Public Property CallGuid() As Guid
        Get
            Return _CallGuid
        End Get
        Set(ByVal value As Guid)
            _CallGuid = value
        End Set
    End Property

    Public Property RecordingGuid() As Guid
        Get
            Return _RecordingGuid
        End Get
        Set(ByVal value As Guid)
            _RecordingGuid = value
        End Set
    End Property

    Public Property RecordingTime() As DateTime
        Get
            Return _RecordingTime
        End Get
        Set(ByVal value As DateTime)
            _RecordingTime = value
        End Set
    End Property

    Public Property RecordingLength() As Integer
        Get
            Return _RecordingLength
        End Get
        Set(ByVal value As Integer)
            _RecordingLength = value
        End Set
    End Property

    Public Property BitRate() As Integer
        Get
            Return _BitRate
        End Get
        Set(ByVal value As Integer)
            _BitRate = value
        End Set
    End Property

    Public Property SampleRate() As Long
        Get
            Return _SampleRate
        End Get
        Set(ByVal value As Long)
            _SampleRate = value
        End Set
    End Property

    Public Property Channels() As Integer
        Get
            Return _Channels
        End Get
        Set(ByVal value As Integer)
            _Channels = value
        End Set
    End Property

    Public Property Downloaded() As Boolean
        Get
            Return _Downloaded
        End Get
        Set(ByVal value As Boolean)
            _Downloaded = value
        End Set
    End Property
#End Region

End Class
