' Defines the event-argument payloads for dialing, line audio endpoints, new calls, audio start
' and demo calls. Each class copies its constructor arguments into public ReadOnly fields, so an
' instance cannot change once built. The classes are marked Serializable so they can be stored in
' the EventArgs field of the serializable command classes.
Imports PhoneBOX.Audio

<Serializable()> _
Public Class LineDialEventArgs : Inherits EventArgs

    Public ReadOnly lineGUID As Guid
    Public ReadOnly number As String
    Public ReadOnly localAudioEndpoint As Net.IPEndPoint
    Public ReadOnly mappedAudioEndpoint As Net.IPEndPoint
    Public ReadOnly codec As CodecDefinition

    ''' <summary>
    ''' Arguments are stored as given, with no null checks, so any field may be Nothing.
    ''' </summary>
    Public Sub New(ByVal lineGUID As Guid, ByVal number As String, ByVal localAudioEndpoint As Net.IPEndPoint, ByVal mappedAudioEndpoint As Net.IPEndPoint, ByVal codec As CodecDefinition)
        Me.lineGUID = lineGUID
        Me.number = number
        Me.localAudioEndpoint = localAudioEndpoint
        Me.mappedAudioEndpoint = mappedAudioEndpoint
        Me.codec = codec
    End Sub

End Class

<Serializable()> _
Public Class LineDeviceAudioEventArgs : Inherits EventArgs

    Public ReadOnly LineGuid As Guid
    Public ReadOnly LocalAudioEndpoint As Net.IPEndPoint
    Public ReadOnly MappedAudioEndpoint As Net.IPEndPoint

    Public Sub New(ByVal line As Guid, ByVal localAudioEndpoint As Net.IPEndPoint, ByVal mappedAudioEndpoint As Net.IPEndPoint)
        Me.LineGuid = line
        Me.LocalAudioEndpoint = localAudioEndpoint
        Me.MappedAudioEndpoint = mappedAudioEndpoint
    End Sub

End Class

<Serializable()> _
Public Class NewCallEventArgs : Inherits EventArgs

    Public ReadOnly Session As PhonecallSession
    Public ReadOnly PhonecallRecord As PhonecallRecord

    Public Sub New(ByVal session As PhonecallSession)
        Me.Session = session
        ' A null session throws here. The record is read once, so a later reassignment of the
        ' session's Phonecall does not update this field.
        Me.PhonecallRecord = session.Phonecall
    End Sub

End Class

<Serializable()> _
Public Class StartAudioEventArgs : Inherits EventArgs

    Public ReadOnly AudioDetails As PhonecallAudioDetails

    Public Sub New(ByVal details As PhonecallAudioDetails)
        Me.AudioDetails = details
    End Sub

End Class


<Serializable()> _
Public Class MakeDemoCallsEventArgs : Inherits EventArgs

    Public ReadOnly Number As String

    ''' <summary>
    ''' Number is stored unchecked and may be empty or Nothing.
    ''' </summary>
    Public Sub New(ByVal number As String)
        Me.Number = number
    End Sub
End Class
