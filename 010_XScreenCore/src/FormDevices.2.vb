Partial Class FormDevices

    ''' <summary>
    ''' Attaches (handle True) or detaches the form's handlers for one device: clicks only when the
    ''' device is available, and always its recordings and fader state.
    ''' </summary>
    Private Sub SetDeviceHandlers(ByVal sipDevice As VisualDevice, ByVal handle As Boolean, ByVal available As Boolean)
        If handle Then
            If available Then AddHandler sipDevice.Clicked, _DeviceClicked
            AddHandler sipDevice.RecordingAvailableChange, AddressOf Device_RecordingAvailableChange
            AddHandler sipDevice.VirtualDevice.FaderStateChanged, _FaderStateChanged
        Else
            RemoveHandler sipDevice.Clicked, _DeviceClicked
            RemoveHandler sipDevice.RecordingAvailableChange, AddressOf Device_RecordingAvailableChange
            RemoveHandler sipDevice.VirtualDevice.FaderStateChanged, _FaderStateChanged
        End If
    End Sub

End Class
