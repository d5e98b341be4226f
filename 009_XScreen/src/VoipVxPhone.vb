''' <summary>
''' A softphone on a VX: the VX puts a line on it as a handset, and the call's audio comes to the
''' phone's audio device as the master announces it (StartAudio / StopAudio).
''' </summary>
Public Class VoipVxPhone

    Public ReadOnly AudioDevice As PhoneBOX.Audio.AudioDevice
    Private _CurrentSession As Guid

    ''' <param name="extensions">Names the phone: its "in/out" extensions, or the handset's line id.</param>
    Public Sub New(ByVal extensions As String)
        AudioDevice = New PhoneBOX.Audio.AudioDeviceHandset(String.Format("VX softphone {0}", extensions), Core.Globals.AudioFolder, Core.Globals.SupportedCodecs, Nothing)
    End Sub

    Public Sub StartAudio(ByVal e As StartAudioEventArgs)
        _CurrentSession = e.AudioDetails.PhonecallSessionGuid
        AudioDevice.StartAudio(e.AudioDetails)
    End Sub

    ''' <summary>Guid.Empty stops the call last started.</summary>
    Public Sub StopAudio(ByVal sessionGuid As Guid)
        AudioDevice.StopAudio(If(sessionGuid = Guid.Empty, _CurrentSession, sessionGuid))
    End Sub

    Public Sub CleanUp()
        AudioDevice.Dispose()
    End Sub

End Class
