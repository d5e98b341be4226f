Imports System.Net
Imports System.Threading

''' <summary>
''' A buddy's connection to the master. It opens the socket to the master's TcpServer, builds the
''' call provider client over it (the subclass picks the provider kind) and starts it. Connected
''' is signalled when the master confirms the connection or reports a version mismatch; VersionOk
''' tells which. Recordings the master sends in parts are written to the audio folder as
''' "&lt;RecordingGuid&gt;.pcm".
''' </summary>
Public MustInherit Class RemotingClient
    Implements IDisposable

    ''' <summary>
    ''' Thrown by the constructor when the Settings choice was taken on the splash screen, so the
    ''' caller opens the settings instead of connecting.
    ''' </summary>
    Public Class ShowSettingsException
        Inherits Exception
    End Class

    ''' <summary>
    ''' Size of each part CallProviderClientProxy sends; part n starts at (n - 1) * this.
    ''' </summary>
    Private Const AudioPartSize As Integer = 100000

    Public Event Disconnected As EventHandler
    Public Event CallRecordingAvailable(ByVal wavFn As String, ByVal recordingGuid As Guid)
    Public Event CancelConnection(ByVal message As String)
    Public Event UserCancelAppStartup As EventHandler
    Public Event RecordingNotAvailable As EventHandler

    Private ReadOnly _Client As BinaryClient
    Private WithEvents _ClientEvents As CallProviderClient
    Private ReadOnly _Connected As New ManualResetEvent(False)
    Private _VersionOk As Boolean
    Private ReadOnly _PartsReceived As New Dictionary(Of Guid, Integer)

    Protected MustOverride Function CreateCallProviderClient(ByVal owner As Form, ByVal client As BinaryClient, ByVal dialResult As CallProvider.DialResultDelegate, ByVal version As Version) As CallProviderClient

    Public Sub New(ByVal owner As Form, ByVal server As String, ByVal port As Integer, ByVal dialResult As CallProvider.DialResultDelegate)
        If Globals.SplashScreen IsNot Nothing AndAlso Globals.SplashScreen.Settings Then Throw New ShowSettingsException()

        Dim address As IPAddress = Nothing
        If Not IPAddress.TryParse(server, address) Then
            address = Array.Find(Dns.GetHostAddresses(server), Function(a) a.AddressFamily = Sockets.AddressFamily.InterNetwork)
        End If
        _Client = New BinaryClient(address, port, False, 8192)
        Try
            _ClientEvents = CreateCallProviderClient(owner, _Client, dialResult, GetType(RemotingClient).Assembly.GetName.Version)
        Catch
            _Client.close()
            Throw
        End Try
        _ClientEvents.ParentConstructorCompleteFlag = True
        _ClientEvents.ParentConstructorComplete.Set()
        _ClientEvents.Start()
    End Sub

    Public ReadOnly Property ClientEvents() As CallProvider
        Get
            Return _ClientEvents
        End Get
    End Property

    Public ReadOnly Property Connected() As WaitHandle
        Get
            Return _Connected
        End Get
    End Property

    Public ReadOnly Property VersionOk() As Boolean
        Get
            Return _VersionOk
        End Get
    End Property

    Private Sub _ClientEvents_Connected(ByVal sender As Object, ByVal e As EventArgs) Handles _ClientEvents.Connected
        _VersionOk = True
        _Connected.Set()
    End Sub

    Private Sub _ClientEvents_VersionMismatch(ByVal sender As Object, ByVal e As EventArgs) Handles _ClientEvents.VersionMismatch
        _VersionOk = False
        _Connected.Set()
    End Sub

    Private Sub _ClientEvents_Disconnected(ByVal sender As Object, ByVal e As EventArgs) Handles _ClientEvents.Disconnected, _ClientEvents.ConnectionError
        RaiseEvent Disconnected(Me, EventArgs.Empty)
    End Sub

    Private Sub _ClientEvents_CancelConnection(ByVal message As String) Handles _ClientEvents.CancelConnection
        RaiseEvent CancelConnection(message)
    End Sub

    Private Sub _ClientEvents_UserCancelAppStartup(ByVal sender As Object, ByVal e As EventArgs) Handles _ClientEvents.UserCancelAppStartup
        RaiseEvent UserCancelAppStartup(Me, e)
    End Sub

    Private Sub _ClientEvents_RecordingNotAvailable(ByVal sender As Object, ByVal e As CallRecordingEventArgs) Handles _ClientEvents.RecordingNotAvailable
        RaiseEvent RecordingNotAvailable(Me, e)
    End Sub

    ''' <summary>
    ''' Parts can arrive on several pool threads and out of order, so each is written at its own
    ''' offset and counted; the last part in order also fixes the file length (a shorter re-download
    ''' leaves no old tail). When all parts are in, the recording is reported.
    ''' </summary>
    Private Sub _ClientEvents_RecordedAudioPart(ByVal sender As Object, ByVal e As RecordedAudioPartEventArgs) Handles _ClientEvents.RecordedAudioPart
        Dim fileName As String = IO.Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", e.RecordingGuid))
        SyncLock _PartsReceived
            Using f As New IO.FileStream(fileName, IO.FileMode.OpenOrCreate)
                f.Seek(CLng(e.Part - 1) * AudioPartSize, IO.SeekOrigin.Begin)
                f.Write(e.Data, 0, e.Data.Length)
                If e.Part = e.Parts Then f.SetLength(f.Position)
            End Using
            Dim count As Integer = 0
            _PartsReceived.TryGetValue(e.RecordingGuid, count)
            If count + 1 < e.Parts Then
                _PartsReceived(e.RecordingGuid) = count + 1
                Return
            End If
            _PartsReceived.Remove(e.RecordingGuid)
        End SyncLock
        RaiseEvent CallRecordingAvailable(fileName, e.RecordingGuid)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _ClientEvents.Disconnect()
        _Client.close()
        _ClientEvents.Dispose()
        _Connected.Close()
    End Sub

End Class
