' Stand-in for the PhoneBOX audio engine: wave playback and the recording editor. With no sound
' card here a player paces through the samples in real time, 20 ms blocks, handing each block to
' its device (levels, recording) and keeping the position and peak the editor window shows.
Imports PhoneBOX.Audio.MediaSuite.Analysis
Imports PhoneBOX.Audio.Providers

Namespace MediaSuite

    Public Class WaveFilePlayer
        Implements IDisposable

        Private ReadOnly _Sink As SampleSink
        Private _Worker As Thread
        Private _Playing As Boolean

        ''' <param name="sink">Gets every block played; Nothing when nobody listens.</param>
        Public Sub New(sink As SampleSink)
            _Sink = sink
        End Sub

        Public ReadOnly Property Position As TimeSpan
        Public ReadOnly Property Peak As Short

        ''' <summary>Plays a PCM .wav file (8, 16 or 24 bit), from the start again at its end when looping.</summary>
        Public Sub StartAudio(fileName As String, [loop] As Boolean)
            Using reader As New BinaryReader(File.OpenRead(fileName))
                If New String(reader.ReadChars(4)) <> "RIFF" Then Throw New InvalidDataException(fileName & " is not a wave file")
                reader.ReadBytes(8)
                Dim bits, rate, channels As Integer
                Do
                    Dim id As New String(reader.ReadChars(4))
                    Dim size As Integer = reader.ReadInt32()
                    If id = "fmt " Then
                        Dim format As Byte() = reader.ReadBytes(size + (size And 1))
                        channels = BitConverter.ToInt16(format, 2)
                        rate = BitConverter.ToInt32(format, 4)
                        bits = BitConverter.ToInt16(format, 14)
                    ElseIf id = "data" Then
                        Play(reader.ReadBytes(size), bits, rate, channels, [loop])
                        Return
                    Else
                        reader.ReadBytes(size + (size And 1))
                    End If
                Loop
            End Using
        End Sub

        Protected Sub Play(data As Byte(), bitsPerSample As Integer, sampleRate As Integer, channels As Integer, repeat As Boolean)
            StopAudio()
            _Playing = True
            _Position = TimeSpan.Zero
            _Worker = New Thread(Sub() Pace(data, bitsPerSample, sampleRate, channels, repeat)) With {.IsBackground = True, .Name = "Wave player"}
            _Worker.Start()
        End Sub

        Private Sub Pace(data As Byte(), bits As Integer, rate As Integer, channels As Integer, repeat As Boolean)
            Dim bytesPerSample As Integer = bits \ 8
            Dim block As Integer = rate \ 50 * channels * bytesPerSample
            Dim offset As Integer = 0
            While _Playing AndAlso block > 0
                If offset >= data.Length - bytesPerSample Then
                    If Not repeat Then Exit While
                    offset = 0
                End If
                Dim count As Integer = Math.Min(block, data.Length - offset) \ bytesPerSample
                Dim samples(count - 1) As Short
                For i As Integer = 0 To count - 1
                    Dim at As Integer = offset + i * bytesPerSample
                    samples(i) = If(bytesPerSample = 1, CShort((data(at) - 128) * 256), BitConverter.ToInt16(data, at + bytesPerSample - 2))
                Next
                offset += count * bytesPerSample
                _Peak = LevelMeter.Peak(samples)
                _Position = TimeSpan.FromSeconds(offset / (rate * channels * bytesPerSample))
                If _Sink IsNot Nothing Then _Sink(samples, channels, rate)
                Thread.Sleep(20)
            End While
            _Playing = False
        End Sub

        Public Sub StopAudio()
            _Playing = False
            If _Worker IsNot Nothing AndAlso _Worker IsNot Thread.CurrentThread Then _Worker.Join(1000)
            _Worker = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopAudio()
        End Sub
    End Class

    ''' <summary>The editor's player: raw PCM recordings to a playback device (empty = the first card's output).</summary>
    Public Class WaveEditPlayerMediaSuite
        Inherits WaveFilePlayer

        Public Sub New(playbackDevice As String, channel As Integer, waveOutMaxBufferSize As TimeSpan, waveOutPrequeue As TimeSpan, asioDriver As AsioDriverInfo)
            MyBase.New(Nothing)
            Me.PlaybackDevice = If(String.IsNullOrEmpty(playbackDevice), Helper.OutputChannels().Keys.FirstOrDefault(), playbackDevice)
        End Sub

        Public ReadOnly Property PlaybackDevice As String

        Public Sub PlayRaw(fileName As String, bitsPerSample As Integer, sampleRate As Integer, channels As Integer)
            Play(File.ReadAllBytes(fileName), bitsPerSample, sampleRate, channels, False)
        End Sub
    End Class

    ''' <summary>The recording editor: the recording's format and length, and playback with position and peak level.</summary>
    Public Class DialogWaveEdit
        Inherits Form

        Private ReadOnly _FileName As String
        Private ReadOnly _Bits, _Rate, _Channels As Integer
        Private ReadOnly _Player As WaveEditPlayerMediaSuite
        Private ReadOnly _Status As New Label With {.Dock = DockStyle.Top, .Height = 24}
        Private WithEvents _Play As New Button With {.Text = "Play", .Dock = DockStyle.Left}
        Private WithEvents _Stop As New Button With {.Text = "Stop", .Dock = DockStyle.Left}
        Private WithEvents _Timer As New System.Windows.Forms.Timer With {.Interval = 100}

        Public Sub New(fileName As String, bitsPerSample As Integer, sampleRate As Integer, channels As Integer, player As WaveEditPlayerMediaSuite)
            _FileName = fileName
            _Bits = bitsPerSample
            _Rate = sampleRate
            _Channels = channels
            _Player = player
            Dim seconds As Double = New FileInfo(fileName).Length / (bitsPerSample \ 8 * channels * sampleRate)
            Text = "Recording editor"
            ClientSize = New Drawing.Size(420, 96)
            Dim info As New Label With {.Dock = DockStyle.Top, .Height = 40,
                .Text = String.Format("{0}{1}{2} bit, {3} Hz, {4} channel(s), {5:0.0} s, to {6}", Path.GetFileName(fileName), Environment.NewLine, bitsPerSample, sampleRate, channels, seconds, player.PlaybackDevice)}
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
            buttons.Controls.AddRange({_Stop, _Play})
            Controls.AddRange({_Status, info, buttons})
        End Sub

        Private Sub Play_Click(sender As Object, e As EventArgs) Handles _Play.Click
            _Player.PlayRaw(_FileName, _Bits, _Rate, _Channels)
            _Timer.Start()
        End Sub

        Private Sub Stop_Click(sender As Object, e As EventArgs) Handles _Stop.Click
            _Player.StopAudio()
        End Sub

        Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles _Timer.Tick
            _Status.Text = String.Format("{0:0.0} s, peak {1}", _Player.Position.TotalSeconds, _Player.Peak)
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            _Timer.Stop()
            _Player.Dispose()
            MyBase.OnFormClosed(e)
        End Sub
    End Class

End Namespace
