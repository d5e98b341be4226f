' Stand-in for the PhoneBOX audio engine: the per-device and music-on-hold channel settings the
' program reads from its ini, and the music-on-hold source that reports a missing input.
Imports PhoneBOX.Audio.MediaSuite

''' <summary>A device's sound-card input and output ("In - name"/"Out - name", Livewire names or addresses), 0-based channels, and the input's mode and level.</summary>
Public Class DeviceParameters
    Public Delegate Function GetDeviceParameters(itemKey As String) As DeviceParameters
    Public Property WaveIn As String
    Public Property WaveInChannel As Integer
    Public Property WaveOut As String
    Public Property WaveOutChannel As Integer
    Public Property InputType As Integer
    Public Property InputLevel As Single
End Class

Public Class MohParameters
    Public Delegate Function GetMohParameters(itemKey As String) As MohParameters
    Public Property InputType As Integer
    Public Property WaveIn As String
    Public Property WaveInChannel As Integer
    Public Property InputLevel As Single
End Class

''' <summary>A music-on-hold source on a sound-card input. LastError is set when that input is not on the cards.</summary>
Public Class AudioMOH
    Public Sub New(parameters As MohParameters)
        If Not AudioControl.ChannelPresent(parameters.WaveIn, parameters.WaveInChannel, Helper.InputChannels()) Then
            LastError = String.Format("Music on hold input {0} (Channel {1}) not found", parameters.WaveIn, parameters.WaveInChannel + 1)
        End If
    End Sub
    Public ReadOnly Property LastError As String
End Class
