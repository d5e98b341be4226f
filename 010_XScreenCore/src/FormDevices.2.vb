Partial Class FormDevices

    ''' <summary>
    ''' Attaches (handle True) or detaches the form's handlers for one device: clicks only when the
    ''' device is available, and always its recordings and fader state.
    ''' </summary>
    Private Sub SetDeviceHandlers(ByVal device As VisualDevice, ByVal handle As Boolean, ByVal available As Boolean)
        If handle Then
            If available Then AddHandler device.Clicked, _DeviceClicked
            AddHandler device.RecordingAvailableChange, AddressOf Device_RecordingAvailableChange
            AddHandler device.VirtualDevice.FaderStateChanged, _FaderStateChanged
        Else
            RemoveHandler device.Clicked, _DeviceClicked
            RemoveHandler device.RecordingAvailableChange, AddressOf Device_RecordingAvailableChange
            RemoveHandler device.VirtualDevice.FaderStateChanged, _FaderStateChanged
        End If
    End Sub

End Class
