Imports System
Imports System.Net

<System.Serializable()> _
Public Class CallAudioEventArgs
    Inherits EventArgs

    Public ReadOnly PhonecallSessionGuid As Guid
    Public ReadOnly LocalAudioEndpoint As IPEndPoint
    Public ReadOnly MappedAudioEndpoint As IPEndPoint

    ''' <summary>
    ''' All three fields are read-only and set only here; the endpoints are stored as given, with no
    ''' check for Nothing.
    ''' </summary>
    Public Sub New(ByVal phonecallSessionGuid As Guid, ByVal localAudioEndpoint As IPEndPoint, ByVal mappedAudioEndpoint As IPEndPoint)
        Me.PhonecallSessionGuid = phonecallSessionGuid
        Me.LocalAudioEndpoint = localAudioEndpoint
        Me.MappedAudioEndpoint = mappedAudioEndpoint
    End Sub

End Class
