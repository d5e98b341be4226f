' Stand-in for the PhoneBOX audio engine: AudioDevice, one audio position of the program. While a
' call's audio runs it receives the call's RTP on the session's local endpoint, raises the output
' level of each block of samples and records them to <folder>\<guid>.pcm, padded with silence so the
' file keeps time with the call; when the last call stops it raises RecordingAvailable.
Imports PhoneBOX.Audio.MediaSuite.Analysis
Imports PhoneBOX.Audio.Providers

Public Class AudioDevice
    Implements IDisposable

    Public Event AvailabiltyChanged As EventHandler
    ' Dial and HangUp come from a handset's own signalling (AudioDeviceHandset ends calls; it dials none).
    Public Event Dial As EventHandler(Of DialEventArgs)
    Public Event HangUp As EventHandler(Of SessionEventArgs)
    Protected Sub OnHangUp(sessionGuid As Guid)
        RaiseEvent HangUp(Me, New SessionEventArgs(sessionGuid))
    End Sub
    Public Event LocalAudioEndpointChanged As EventHandler(Of EndPointChangedEventArgs)
    Public Event RecordingAvailable As EventHandler(Of RecordingAvailableEventArgs)
    Public Event WaveOutLevel As EventHandler(Of WaveLevelEventArgs)

    Private ReadOnly _Name, _Folder As String
    Private ReadOnly _Bits, _Rate, _Channels As Integer
    Private ReadOnly _Sessions As New Dictionary(Of Guid, ISession)
    Private ReadOnly _Receivers As New Dictionary(Of Guid, RtpReceiver)
    Private ReadOnly _Lock As New Object
    Private _Recorder As PcmRecorder
    Private _Available As Boolean = True

    ''' <param name="folder">Where recordings go; Nothing records nothing.</param>
    Public Sub New(name As String, folder As String, bitsPerSample As Integer, sampleRate As Integer, channels As Integer)
        _Name = name
        _Folder = folder
        _Bits = bitsPerSample
        _Rate = sampleRate
        _Channels = channels
    End Sub

    Public Property OutputDebugAudio As Boolean

    Public ReadOnly Property Available As Boolean
        Get
            Return _Available
        End Get
    End Property

    Protected Sub SetAvailable(value As Boolean)
        If value = _Available Then Return
        _Available = value
        RaiseEvent AvailabiltyChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub CallRinging(session As ISession)
        ' A stand-in device has no ringer; the program plays its own ringtone.
        DebugLine("ringing " & session.PhonecallSessionGuid.ToString())
    End Sub

    Public Sub DialFailed(e As EventArgs)
        ' A stand-in device has no tone generator to signal a failed dial.
        DebugLine("dial failed")
    End Sub

    Public Function HasCall(sessionGuid As Guid) As Boolean
        SyncLock _Lock
            Return _Sessions.ContainsKey(sessionGuid)
        End SyncLock
    End Function

    Public Sub StartAudio(session As ISession)
        Dim sessionGuid As Guid = session.PhonecallSessionGuid
        SyncLock _Lock
            If _Sessions.ContainsKey(sessionGuid) Then Return
            _Sessions.Add(sessionGuid, session)
            If _Recorder Is Nothing AndAlso Not String.IsNullOrEmpty(_Folder) Then _Recorder = New PcmRecorder(_Folder, _Bits, _Rate, _Channels)
            If _Recorder IsNot Nothing Then _Recorder.TouchedCalls(sessionGuid) = session.PhonecallRecordGuid
        End SyncLock
        AddHandler session.SessionEnded, AddressOf Session_Stopped
        AddHandler session.SessionCancelled, AddressOf Session_Stopped
        DebugLine("start audio " & sessionGuid.ToString())
        OpenAudio(session)
    End Sub

    ''' <summary>
    ''' Receives the session's RTP on its local endpoint. When that port can't be had, a free port on
    ''' the same address is taken and LocalAudioEndpointChanged asks for the call to be moved there.
    ''' </summary>
    Protected Overridable Sub OpenAudio(session As ISession)
        Dim endpoint As IPEndPoint = session.LocalAudioEndpoint
        If endpoint Is Nothing Then Return
        Dim receiver As RtpReceiver
        Try
            receiver = New RtpReceiver(endpoint, AddressOf HandleSamples)
        Catch ex As SocketException
            Try
                receiver = New RtpReceiver(New IPEndPoint(endpoint.Address, 0), AddressOf HandleSamples)
            Catch ex2 As SocketException
                DebugLine(String.Format("no RTP on {0}: {1}", endpoint, ex2.Message))
                Return
            End Try
            RaiseEvent LocalAudioEndpointChanged(Me, New EndPointChangedEventArgs(endpoint, receiver.LocalEndPoint))
        End Try
        SyncLock _Lock
            If _Sessions.ContainsKey(session.PhonecallSessionGuid) Then
                _Receivers(session.PhonecallSessionGuid) = receiver
                receiver = Nothing
            End If
        End SyncLock
        If receiver IsNot Nothing Then receiver.Dispose()
    End Sub

    ''' <summary>Raises the level of a block of output samples and records it while a call's audio runs.</summary>
    Protected Sub HandleSamples(samples As Short(), channels As Integer, sampleRate As Integer)
        RaiseEvent WaveOutLevel(Me, New WaveLevelEventArgs(LevelMeter.Peak(samples)))
        SyncLock _Lock
            If _Recorder IsNot Nothing Then _Recorder.Write(samples, channels, sampleRate)
        End SyncLock
    End Sub

    Public Sub StopAudio(sessionGuid As Guid)
        Dim session As ISession = Nothing
        Dim finished As RecordingAvailableEventArgs = Nothing
        SyncLock _Lock
            If Not _Sessions.TryGetValue(sessionGuid, session) Then Return
            _Sessions.Remove(sessionGuid)
            Dim receiver As RtpReceiver = Nothing
            If _Receivers.TryGetValue(sessionGuid, receiver) Then
                receiver.Dispose()
                _Receivers.Remove(sessionGuid)
            End If
            If _Sessions.Count = 0 AndAlso _Recorder IsNot Nothing Then
                finished = _Recorder.Finish()
                _Recorder = Nothing
            End If
        End SyncLock
        RemoveHandler session.SessionEnded, AddressOf Session_Stopped
        RemoveHandler session.SessionCancelled, AddressOf Session_Stopped
        DebugLine("stop audio " & sessionGuid.ToString())
        If finished IsNot Nothing Then RaiseEvent RecordingAvailable(Me, finished)
    End Sub

    Private Sub Session_Stopped(sender As Object, e As EventArgs)
        StopAudio(DirectCast(sender, ISession).PhonecallSessionGuid)
    End Sub

    Private Sub DebugLine(message As String)
        If OutputDebugAudio Then Trace.WriteLine(String.Format("{0} - {1}", Me, message))
    End Sub

    Public Overrides Function ToString() As String
        Return "AudioDevice " & _Name
    End Function

    ''' <summary>Stops every call's audio, which finishes the recording.</summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Dim running As Guid()
        SyncLock _Lock
            running = _Sessions.Keys.ToArray()
        End SyncLock
        For Each sessionGuid As Guid In running
            StopAudio(sessionGuid)
        Next
    End Sub
End Class

''' <summary>A recording in progress: raw little-endian PCM in the device's format.</summary>
Friend NotInheritable Class PcmRecorder
    Public ReadOnly RecordingGuid As Guid = Guid.NewGuid()
    Public ReadOnly TouchedCalls As New Dictionary(Of Guid, Guid)
    Private ReadOnly _Start As Date = Date.Now
    Private ReadOnly _Stream As FileStream
    Private ReadOnly _Bits, _Rate, _Channels As Integer
    Private _Frames As Long

    Public Sub New(folder As String, bitsPerSample As Integer, sampleRate As Integer, channels As Integer)
        _Bits = bitsPerSample
        _Rate = sampleRate
        _Channels = channels
        Directory.CreateDirectory(folder)
        _Stream = New FileStream(Path.Combine(folder, String.Format("{0}.pcm", RecordingGuid)), FileMode.Create, FileAccess.Write)
    End Sub

    ''' <summary>Writes samples given at another rate or channel count in the file's format (nearest sample, mono copied to every channel).</summary>
    Public Sub Write(samples As Short(), channels As Integer, sampleRate As Integer)
        Dim outFrames As Long = CLng(samples.Length \ channels) * _Rate \ sampleRate
        PadTo(ElapsedFrames() - outFrames)
        For i As Long = 0 To outFrames - 1
            Dim source As Integer = CInt(i * sampleRate \ _Rate) * channels
            For c As Integer = 0 To _Channels - 1
                WriteSample(samples(source + Math.Min(c, channels - 1)))
            Next
        Next
        _Frames += outFrames
    End Sub

    Public Function Finish() As RecordingAvailableEventArgs
        PadTo(ElapsedFrames())
        _Stream.Close()
        Return New RecordingAvailableEventArgs(RecordingGuid, _Start, TimeSpan.FromSeconds(_Frames / _Rate), _Rate * _Bits * _Channels, _Rate, _Channels, TouchedCalls)
    End Function

    Private Function ElapsedFrames() As Long
        Return CLng((Date.Now - _Start).TotalSeconds * _Rate)
    End Function

    ''' <summary>Silence up to the given frame, so gaps in the received audio keep their time.</summary>
    Private Sub PadTo(frame As Long)
        If frame <= _Frames Then Return
        Dim silence(CInt((frame - _Frames) * _Channels * (_Bits \ 8)) - 1) As Byte
        _Stream.Write(silence, 0, silence.Length)
        _Frames = frame
    End Sub

    Private Sub WriteSample(sample As Short)
        If _Bits = 24 Then _Stream.WriteByte(0)
        _Stream.WriteByte(CByte(sample And &HFF))
        _Stream.WriteByte(CByte((sample >> 8) And &HFF))
    End Sub
End Class
