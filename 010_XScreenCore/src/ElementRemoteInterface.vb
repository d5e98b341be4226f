Imports System.Net
Imports VelroTo.Axia

''' <summary>
''' Axia Element console GPIO, through the console's LWRP port. Each mapped Livewire channel is the
''' GPIO port of one device. Of its five pins, pin 0 is the fader start and pin 1 the fader stop
''' button; Low is active. The console's reports of these set the device's fader state and, when
''' [element] startButton / stopButton is 1, also answer the next call / drop the call. Towards
''' the console, pin 0 of a channel is held Low while its device is in a call and pin 1 while
''' calls are ringing.
''' </summary>
Friend Class ElementRemoteInterface
    Inherits GPIRemoteInterface

    Private Const LwrpPort As Integer = 93
    Private Const PinStart As Integer = 0
    Private Const PinStop As Integer = 1

    Private WithEvents _Driver As AxiaAudioDriver
    ''' <summary>Livewire channel to device index.</summary>
    Private ReadOnly _ChannelDevices As New Dictionary(Of Integer, Integer)
    Private ReadOnly _RingingProviders As New List(Of Integer)
    Private ReadOnly _StartAnswers As Boolean = IniFile.GetIniSetting(Globals.SettingsInifile, "element", "startButton", "0") = "1"
    Private ReadOnly _StopDrops As Boolean = IniFile.GetIniSetting(Globals.SettingsInifile, "element", "stopButton", "0") = "1"

    Public Sub New(ByVal callProvider As CallProvider, ByVal elementIp As IPAddress)
        _Driver = New AxiaAudioDriver(New IPEndPoint(elementIp, LwrpPort))
        Hook(callProvider)
    End Sub

    Public Sub AddChannelDeviceMap(ByVal livewireChannel As Integer, ByVal deviceIndex As Integer)
        _ChannelDevices(livewireChannel) = deviceIndex
    End Sub

    Private Sub _Driver_GpoStateChange(ByVal sender As Object, ByVal e As AxiaGpioStateChangeEventArgs) Handles _Driver.GpoStateChange
        Dim deviceIndex As Integer
        If e.State <> AxiaGpio.GpioState.Low OrElse Not _ChannelDevices.TryGetValue(e.GpioNumber, deviceIndex) Then Return
        Try
            Select Case e.Pin
                Case PinStart
                    FaderClosedChanged(deviceIndex, False)
                    If _StartAnswers Then AnswerDevice(deviceIndex)
                Case PinStop
                    FaderClosedChanged(deviceIndex, True)
                    If _StopDrops Then DropDevice(deviceIndex)
            End Select
        Catch ex As ArgumentOutOfRangeException
            Log.WriteWarning("{0} - channel {1} maps to device {2}, which is not there", ToString(), e.GpioNumber, deviceIndex)
        End Try
    End Sub

    Private Sub _Driver_Disconnected(ByVal sender As Object, ByVal e As EventArgs) Handles _Driver.Disconnected
        Log.WriteWarning("{0} - console disconnected", ToString())
    End Sub

    Public Overrides Sub SetOccupiedState(ByVal deviceIndex As Integer, ByVal contactClosed As Boolean)
        For Each map As KeyValuePair(Of Integer, Integer) In _ChannelDevices
            If map.Value = deviceIndex Then SetPin(map.Key, PinStart, contactClosed)
        Next
    End Sub

    Public Overrides Sub SetRingingState(ByVal providerIndex As Integer, ByVal contactClosed As Boolean)
        _RingingProviders.Remove(providerIndex)
        If contactClosed Then _RingingProviders.Add(providerIndex)
        For Each channel As Integer In _ChannelDevices.Keys
            SetPin(channel, PinStop, _RingingProviders.Count > 0)
        Next
    End Sub

    Private Sub SetPin(ByVal channel As Integer, ByVal pin As Integer, ByVal active As Boolean)
        Try
            _Driver.SetGpi(channel, pin, If(active, AxiaGpio.GpioState.Low, AxiaGpio.GpioState.High))
        Catch ex As Exception
            Log.WriteError("{0} - setting channel {1} pin {2} - {3}", ToString(), channel, pin, ex.Message)
        End Try
    End Sub

    Protected Overrides Sub CleanUp()
        _Driver.Dispose()
    End Sub

    Public Overrides Function ToString() As String
        Return _Driver.ToString()
    End Function

End Class
