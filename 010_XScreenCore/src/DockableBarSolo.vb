''' <summary>
''' The compact floating bar: the accept-calls, drop and lock buttons of the main tool bar (FormMain
''' keeps their state in step with its own copies) followed by one button per device, which shows
''' the device's number and name, is checked while the device is the selected one and is greyed
''' while the device is unavailable.
''' </summary>
Public Class DockableBarSolo

    Public Sub AddDevice(ByVal device As VisualDevice)
        Dim button As New ToolStripButton(String.Format("{0} {1}", device.DeviceNumber, device.DeviceName))
        button.Tag = device
        ToolStripBar.Items.Add(button)
        UpdateDevices()
    End Sub

    ''' <summary>
    ''' Removes the device buttons; the three call buttons and the separator stay.
    ''' </summary>
    Public Sub Clear()
        For i As Integer = ToolStripBar.Items.Count - 1 To 0 Step -1
            If TypeOf ToolStripBar.Items(i).Tag Is VisualDevice Then ToolStripBar.Items.RemoveAt(i)
        Next
    End Sub

    Public Sub UpdateDevices()
        For Each item As ToolStripItem In ToolStripBar.Items
            Dim device As VisualDevice = TryCast(item.Tag, VisualDevice)
            If device IsNot Nothing Then
                CType(item, ToolStripButton).Checked = device.SelectedDeviceIndicatorVisible
                item.Enabled = device.Available
            End If
        Next
    End Sub

End Class
