' Stand-in for the PhoneBOX audio engine: the session interface the engine plays calls through
' (implemented by the program's PhonecallSession / PhonecallAudioDetails) and the event data its
' devices raise (dial, hang-up, endpoint change, finished recording, output level).

''' <summary>A call as the engine sees it: its local RTP endpoint, its guids and its end events.</summary>
Public Interface ISession
    Event SessionCancelled As EventHandler
    Event SessionEnded As EventHandler
    Event SessionUnheld As EventHandler
    ReadOnly Property Received As Boolean
    ReadOnly Property Jitter As TimeSpan
    Property LocalAudioEndpoint As IPEndPoint
    ReadOnly Property PhonecallRecordGuid As Guid
    ReadOnly Property PhonecallSessionGuid As Guid
End Interface

Public Class DialEventArgs
    Inherits EventArgs
    Public Sub New(number As String)
        Me.Number = number
    End Sub
    Public ReadOnly Property Number As String
End Class

Public Class SessionEventArgs
    Inherits EventArgs
    Public Sub New(sessionGuid As Guid)
        Me.SessionGuid = sessionGuid
    End Sub
    Public ReadOnly Property SessionGuid As Guid
End Class

<Serializable()>
Public Class EndPointChangedEventArgs
    Inherits EventArgs
    Public Sub New(oldEndPoint As IPEndPoint, newEndPoint As IPEndPoint)
        Me.NewEndPoint = newEndPoint
    End Sub
    Public ReadOnly Property NewEndPoint As IPEndPoint
End Class

''' <summary>A finished recording: the file is &lt;RecordingGuid&gt;.pcm (raw PCM, little-endian) in the device's folder.</summary>
<Serializable()>
Public Class RecordingAvailableEventArgs
    Inherits EventArgs
    Public Sub New(recordingGuid As Guid, recordingTime As Date, recordingLength As TimeSpan, bitRate As Integer, sampleRate As Integer, channels As Integer, touchedCalls As Dictionary(Of Guid, Guid))
        Me.RecordingGuid = recordingGuid
        Me.RecordingTime = recordingTime
        Me.RecordingLength = recordingLength
        Me.BitRate = bitRate
        Me.SampleRate = sampleRate
        Me.Channels = channels
        Me.TouchedCalls = touchedCalls
    End Sub
    Public ReadOnly Property RecordingGuid As Guid
    Public ReadOnly Property RecordingTime As Date
    Public ReadOnly Property RecordingLength As TimeSpan
    ''' <summary>Bits per second of the file: sample rate x bits per sample x channels.</summary>
    Public ReadOnly Property BitRate As Integer
    Public ReadOnly Property SampleRate As Integer
    Public ReadOnly Property Channels As Integer
    ''' <summary>Session guid → call record guid of every call heard in the recording.</summary>
    Public ReadOnly Property TouchedCalls As Dictionary(Of Guid, Guid)
End Class

''' <summary>Peak sample (signed, largest magnitude) of a block of output audio.</summary>
Public Class WaveLevelEventArgs
    Inherits EventArgs
    Public Sub New(level As Short)
        Me.Level = level
    End Sub
    Public ReadOnly Property Level As Short
End Class
