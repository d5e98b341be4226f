' Stand-in for the PhoneBOX audio engine: the MediaSuite engine and its devices. The engine lists
' the stand-in's cards (MediaDevices.SoundCards) as sound-card channels and as ASIO drivers; its
' devices are a sound-card position (with a wave-file player for the ringtone) and a Livewire
' record device that listens to the caller's Livewire stream and records the calls on it.
Imports PhoneBOX.Audio.MediaDevices
Imports PhoneBOX.Audio.Providers

Namespace MediaSuite

    Public Class AudioControlMediaSuite
        Inherits AudioControl

        ''' <summary>
        ''' The RTP port range, packet size and buffer settings are taken as given; the stand-in uses
        ''' the first RTP port and the payload for DefaultCodec, and the ASIO driver when it names a card.
        ''' </summary>
        Public Sub New(rtpLowPort As Integer, rtpHighPort As Integer, payload As RTPAVPProfile, packetSize As UInteger, localIp As IPAddress,
                       waveOutMaxBufferSize As TimeSpan, waveOutPrequeue As TimeSpan, waveInBufferSize As TimeSpan, waveInMaxBuffers As Integer,
                       waveInPrefetch As TimeSpan, asioDriver As String, asioBufferSize As Integer, silent As Boolean)
            MyBase.New(CodecDefinition.FromPayload(payload, New IPEndPoint(If(localIp, IPAddress.Any), rtpLowPort)))
            Me.WaveOutMaxBufferSize = waveOutMaxBufferSize
            Me.WaveOutPrequeue = waveOutPrequeue
            Dim card As String = AsioDrivers.FirstOrDefault(Function(name) String.Equals(name, asioDriver, StringComparison.OrdinalIgnoreCase))
            If card IsNot Nothing Then Me.AsioDriver = New AsioDriverInfo(card, asioBufferSize)
        End Sub

        Public Overrides ReadOnly Property Type As AudioControlType
            Get
                Return AudioControlType.MediaSuite
            End Get
        End Property

        Public ReadOnly Property AsioDrivers As IEnumerable(Of String)
            Get
                Return SoundCards.List().Keys
            End Get
        End Property

        ''' <summary>The configured ASIO driver, or Nothing when the setting names no card.</summary>
        Public ReadOnly Property AsioDriver As AsioDriverInfo
        Public ReadOnly Property WaveOutMaxBufferSize As TimeSpan
        Public ReadOnly Property WaveOutPrequeue As TimeSpan

        Public Sub PreloadEncoder()
            ' The stand-in has no encoder to load ahead.
        End Sub

        Public Sub PreloadRTPFrame()
            ' The stand-in builds no RTP frames ahead: it only receives.
        End Sub

        Public Overrides Function CreateLWRecordDevice2(channelLetter As Char, name As String, parameters As DeviceParameters, folder As String, localIp As IPAddress) As AudioDevice
            Return New AudioRecordLWDeviceMediaSuite(channelLetter, name, parameters, folder, localIp)
        End Function
    End Class

    Public Class AsioDriverInfo
        Private ReadOnly _Name As String
        Private ReadOnly _BufferSize As Integer

        Public Sub New(name As String, bufferSize As Integer)
            _Name = name
            _BufferSize = bufferSize
        End Sub

        Public Sub ShowControlPanel()
            Dim channels As Integer() = Nothing
            If Not SoundCards.List().TryGetValue(_Name, channels) Then channels = {0, 0}
            MessageBox.Show(String.Format("{0}: {1} inputs, {2} outputs, buffer {3} samples", _Name, channels(0), channels(1), _BufferSize), "ASIO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class

    Public NotInheritable Class Helper
        Private Sub New()
        End Sub

        ''' <summary>"In - card" → input channels of each card.</summary>
        Friend Shared Function InputChannels() As Dictionary(Of String, Integer)
            Return SoundCards.List().Where(Function(c) c.Value(0) > 0).ToDictionary(Function(c) "In - " & c.Key, Function(c) c.Value(0))
        End Function

        ''' <summary>"Out - card" → output channels of each card.</summary>
        Friend Shared Function OutputChannels() As Dictionary(Of String, Integer)
            Return SoundCards.List().Where(Function(c) c.Value(1) > 0).ToDictionary(Function(c) "Out - " & c.Key, Function(c) c.Value(1))
        End Function

        Public Shared Function GetWaveInDeviceChannels(progress As AudioControl.SoundProgressCheck) As Dictionary(Of String, AudioControl.WaveInDeviceInfo)
            If progress IsNot Nothing Then progress("Listing sound card inputs")
            Return InputChannels().ToDictionary(Function(c) c.Key, Function(c) New AudioControl.WaveInDeviceInfo With {.Details = c.Key.Substring(5), .Channels = c.Value})
        End Function

        Public Shared Function GetWaveOutDeviceChannels(progress As AudioControl.SoundProgressCheck) As Dictionary(Of String, AudioControl.WaveOutDeviceInfo)
            If progress IsNot Nothing Then progress("Listing sound card outputs")
            Return OutputChannels().ToDictionary(Function(c) c.Key, Function(c) New AudioControl.WaveOutDeviceInfo With {.Details = c.Key.Substring(6), .Channels = c.Value})
        End Function
    End Class

    ''' <summary>A sound-card position (16-bit 48 kHz stereo); unavailable when its channels are not on the cards.</summary>
    Public Class AudioDeviceMediaSuite
        Inherits AudioDevice

        Private _WavePlayer As WaveFilePlayer

        Public Sub New(name As String, parameters As DeviceParameters, folder As String)
            MyBase.New(name, folder, 16, 48000, 2)
            SetAvailable(AudioControl.ChannelPresent(parameters.WaveIn, parameters.WaveInChannel, Helper.InputChannels()) AndAlso
                         AudioControl.ChannelPresent(parameters.WaveOut, parameters.WaveOutChannel, Helper.OutputChannels()))
        End Sub

        ''' <summary>Plays wave files to this position's output; a new player is made after one is dropped.</summary>
        Public Property WavePlayer As WaveFilePlayer
            Get
                If _WavePlayer Is Nothing Then _WavePlayer = New WaveFilePlayer(AddressOf HandleSamples)
                Return _WavePlayer
            End Get
            Set(value As WaveFilePlayer)
                _WavePlayer = value
            End Set
        End Property

        ''' <summary>Plays a DTMF digit (its two tones, 100 ms) into this position's audio.</summary>
        Public Sub SendDTMF(digit As Char)
            Dim index As Integer = "123A456B789C*0#D".IndexOf(Char.ToUpper(digit))
            If index < 0 Then Return
            Dim low As Double = {697, 770, 852, 941}(index \ 4), high As Double = {1209, 1336, 1477, 1633}(index Mod 4)
            Dim samples(4799) As Short
            For i As Integer = 0 To samples.Length - 1
                samples(i) = CShort(8000 * (Math.Sin(2 * Math.PI * low * i / 48000) + Math.Sin(2 * Math.PI * high * i / 48000)))
            Next
            HandleSamples(samples, 1, 48000)
        End Sub

        Public Overrides Sub Dispose()
            If _WavePlayer IsNot Nothing Then _WavePlayer.Dispose()
            MyBase.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' A Livewire record device (24-bit 48 kHz stereo). It listens to the caller's stream (the WaveOut
    ''' address, Livewire RTP port 5004) on localIp from the start; its calls' audio is that stream.
    ''' The channel letter and the air stream (WaveIn) are taken as given.
    ''' </summary>
    Public Class AudioRecordLWDeviceMediaSuite
        Inherits AudioDevice

        Private Const LivewirePort As Integer = 5004
        Private ReadOnly _Receiver As RtpReceiver

        Public Sub New(channelLetter As Char, name As String, parameters As DeviceParameters, folder As String, localIp As IPAddress)
            MyBase.New(name, folder, 24, 48000, 2)
            CallerIp = parameters.WaveOut
            Dim stream As IPAddress = Nothing
            If IPAddress.TryParse(CallerIp, stream) Then
                Try
                    _Receiver = New RtpReceiver(New IPEndPoint(stream, LivewirePort), AddressOf HandleSamples, localIp)
                Catch ex As SocketException
                    Trace.WriteLine(String.Format("{0}: no Livewire stream {1} - {2}", name, CallerIp, ex.Message))
                End Try
            End If
            SetAvailable(_Receiver IsNot Nothing)
        End Sub

        Public ReadOnly Property CallerIp As String

        ''' <summary>The Livewire stream number of a stream address 239.192.x.y: x * 256 + y.</summary>
        Public Shared Function GetLivewireStream(callerIp As String) As Integer
            Dim bytes As Byte() = IPAddress.Parse(callerIp).GetAddressBytes()
            Return bytes(2) * 256 + bytes(3)
        End Function

        Protected Overrides Sub OpenAudio(session As ISession)
            ' The call's audio is the Livewire stream, received from the start.
        End Sub

        Public Overrides Sub Dispose()
            If _Receiver IsNot Nothing Then _Receiver.Dispose()
            MyBase.Dispose()
        End Sub
    End Class

End Namespace
