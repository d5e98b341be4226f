''' <summary>
''' GPIO on an Advantech digital I/O card. Inputs 0 to 3 answer the next call of devices 0 to 3
''' when their contact closes, inputs 4 to 7 drop that device's call. Outputs 0 to 3 are closed
''' while devices 0 to 3 are in a call, outputs 4 to 7 while the call services 0 to 3 ring.
''' </summary>
Friend Class AdvantechGPIRemoteInterface
    Inherits GPIRemoteInterface

    Private WithEvents _Device As VelroTo.Advantech.Device

    Public Sub New(ByVal callProvider As CallProvider, ByVal deviceKey As Integer, ByVal deviceName As String)
        _Device = New VelroTo.Advantech.Device(deviceKey, deviceName)
        Hook(callProvider)
    End Sub

    Private Sub _Device_InputStateChanged(ByVal sender As Object, ByVal e As VelroTo.Advantech.InputStateEventArgs) Handles _Device.InputStateChanged
        If Not e.Closed Then Return
        Try
            Select Case e.Index
                Case 0 To 3 : AnswerDevice(e.Index)
                Case 4 To 7 : DropDevice(e.Index - 4)
            End Select
        Catch ex As ArgumentOutOfRangeException
            Log.WriteWarning("{0} - input {1} has no device", ToString(), e.Index)
        End Try
    End Sub

    Public Overrides Sub SetOccupiedState(ByVal deviceIndex As Integer, ByVal contactClosed As Boolean)
        SetOutput(deviceIndex, contactClosed)
    End Sub

    Public Overrides Sub SetRingingState(ByVal providerIndex As Integer, ByVal contactClosed As Boolean)
        SetOutput(4 + providerIndex, contactClosed)
    End Sub

    Private Sub SetOutput(ByVal index As Integer, ByVal closed As Boolean)
        Try
            _Device.SetOutputState(index, closed)
        Catch ex As Exception
            Log.WriteError("{0} - output {1} - {2}", ToString(), index, ex.Message)
        End Try
    End Sub

    Protected Overrides Sub CleanUp()
        _Device.Dispose()
    End Sub

    Public Overrides Function ToString() As String
        Return _Device.ToString()
    End Function

End Class
