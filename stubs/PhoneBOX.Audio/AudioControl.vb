' Stand-in for the PhoneBOX audio engine: AudioControl, the engine root. It lists the stand-in's
' sound-card channels (MediaDevices.SoundCards), checks configured channels against them, reports
' a diagnostics summary, negotiates codecs from SDP bodies and creates record devices.
Imports PhoneBOX.Audio.MediaSuite

Public MustInherit Class AudioControl
    Implements IDisposable

    Public Enum AudioControlType
        Native
        Wave
        MediaSuite
        TypeSilentMode
    End Enum

    Public Delegate Sub SoundProgressCheck(message As String)

    ''' <summary>A sound-card input: Details is the card name, Channels its number of input channels.</summary>
    Public Class WaveInDeviceInfo
        Public Property Details As String
        Public Property Channels As Integer
    End Class

    Public Class WaveOutDeviceInfo
        Public Property Details As String
        Public Property Channels As Integer
    End Class

    Protected Sub New(defaultCodec As CodecDefinition)
        Me.DefaultCodec = defaultCodec
    End Sub

    Public MustOverride ReadOnly Property Type As AudioControlType

    ''' <summary>The codec every outgoing call is dialled with: the configured payload at the engine's first RTP port.</summary>
    Public ReadOnly Property DefaultCodec As CodecDefinition

    Public MustOverride Function CreateLWRecordDevice2(channelLetter As Char, name As String, parameters As DeviceParameters, folder As String, localIp As IPAddress) As AudioDevice

    Public Function GetWaveInDeviceChannels(progress As SoundProgressCheck) As Dictionary(Of String, WaveInDeviceInfo)
        Return Helper.GetWaveInDeviceChannels(progress)
    End Function

    Public Function GetWaveOutDeviceChannels(progress As SoundProgressCheck) As Dictionary(Of String, WaveOutDeviceInfo)
        Return Helper.GetWaveOutDeviceChannels(progress)
    End Function

    ''' <summary>True when every (device, 0-based channel) pair is on the cards; each missing one is reported through progress.</summary>
    Public Function CheckDeviceChannels(inChannels As List(Of KeyValuePair(Of String, Integer)), outChannels As List(Of KeyValuePair(Of String, Integer)), progress As SoundProgressCheck) As Boolean
        Dim ok As Boolean = AllPresent(inChannels, Helper.InputChannels(), progress)
        Return AllPresent(outChannels, Helper.OutputChannels(), progress) And ok
    End Function

    Private Shared Function AllPresent(wanted As List(Of KeyValuePair(Of String, Integer)), available As Dictionary(Of String, Integer), progress As SoundProgressCheck) As Boolean
        Dim ok As Boolean = True
        For Each channel In wanted
            If Not ChannelPresent(channel.Key, channel.Value, available) Then
                ok = False
                If progress IsNot Nothing Then progress(String.Format("{0} (Channel {1}) not found", channel.Key, channel.Value + 1))
            End If
        Next
        Return ok
    End Function

    ''' <summary>Shows, for each configured device and music-on-hold source, its channels and whether the cards have them.</summary>
    Public Sub ShowDiagnostics(owner As IWin32Window, iniFile As String, devices As Integer, mohs As Integer, getDeviceParameters As DeviceParameters.GetDeviceParameters, getMohParameters As MohParameters.GetMohParameters)
        Dim inputs As Dictionary(Of String, Integer) = Helper.InputChannels()
        Dim outputs As Dictionary(Of String, Integer) = Helper.OutputChannels()
        Dim report As New System.Text.StringBuilder()
        report.AppendLine("Settings: " & iniFile)
        For i As Integer = 1 To devices
            Dim p As DeviceParameters = getDeviceParameters(CStr(i))
            report.AppendLine(String.Format("Device {0}: in {1}, out {2}", i, Describe(p.WaveIn, p.WaveInChannel, inputs), Describe(p.WaveOut, p.WaveOutChannel, outputs)))
        Next
        For i As Integer = 1 To mohs
            Dim p As MohParameters = getMohParameters(CStr(i))
            report.AppendLine(String.Format("MOH {0}: in {1}", i, Describe(p.WaveIn, p.WaveInChannel, inputs)))
        Next
        MessageBox.Show(owner, report.ToString(), "Audio diagnostics", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Shared Function Describe(device As String, channel As Integer, available As Dictionary(Of String, Integer)) As String
        If String.IsNullOrEmpty(device) Then Return "not configured"
        Return String.Format("{0} (Channel {1}){2}", device, channel + 1, If(ChannelPresent(device, channel, available), "", " NOT FOUND"))
    End Function

    ''' <summary>Livewire names and stream addresses always count as present; sound-card channels must exist on the card.</summary>
    Friend Shared Function ChannelPresent(device As String, channel As Integer, available As Dictionary(Of String, Integer)) As Boolean
        If String.IsNullOrEmpty(device) Then Return False
        Dim address As IPAddress = Nothing
        If device.StartsWith("LIVEWIRE") OrElse IPAddress.TryParse(device, address) Then Return True
        Dim count As Integer
        Return available.TryGetValue(device, count) AndAlso channel >= 0 AndAlso channel < count
    End Function

    Public Function GetBestFitCodecDefinition(sdpBody As String, supportedCodecs As List(Of CodecDefinition.Codecs)) As CodecDefinition
        Return CodecDefinition.BestFit(sdpBody, supportedCodecs)
    End Function

    ''' <summary>The engine itself holds nothing to release: each device owns its sockets and recording.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
