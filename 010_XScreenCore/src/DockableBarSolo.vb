''' <summary>
''' The compact floating bar: the accept-calls, drop and lock buttons of the main tool bar (FormMain
''' keeps their state in step with its own copies) followed by one button per line and per device.
''' A device button shows the device's number and name, is checked while the device is the selected
''' one and is greyed while the device is unavailable. Clicking a button acts as a left click on the
''' line or device in its dock.
''' </summary>
Public Class DockableBarSolo

    Public Event DeviceClicked As EventHandler(Of PhonecallMouseEventArgs)
    Public Event LineClicked As EventHandler(Of MouseEventArgs)

    Public Sub AddLine(ByVal line As VisualLine)
        ToolStripBar.Items.Add(New ToolStripButton(String.Format("{0} {1}", line.VirtualLine.LineNumber, line.VirtualLine.IdleText)) With {.Tag = line})
    End Sub

    Public Sub RemoveLines()
        For i As Integer = ToolStripBar.Items.Count - 1 To 0 Step -1
            If TypeOf ToolStripBar.Items(i).Tag Is VisualLine Then ToolStripBar.Items.RemoveAt(i)
        Next
    End Sub

    Private Sub ToolStripBar_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles ToolStripBar.ItemClicked
        Dim click As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
        If TypeOf e.ClickedItem.Tag Is VisualLine Then RaiseEvent LineClicked(e.ClickedItem.Tag, click)
        If TypeOf e.ClickedItem.Tag Is VisualDevice Then RaiseEvent DeviceClicked(e.ClickedItem.Tag, New PhonecallMouseEventArgs(Nothing, click))
    End Sub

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
