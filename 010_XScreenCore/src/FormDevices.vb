' An abstract dockable panel that keeps one VisualDevice control for each VirtualDevice reported
' by the call provider, shows them in a flow panel and in the dockable bar, and tracks one
' selected device. The provider's add and remove events are moved to the UI thread with Invoke
' before the dictionary, panel and bar change. Subclasses supply the audio device through
' CreateAudioDevice for devices this client owns. Selection always changes through
' SelectedVirtualDevice, which moves the indicator and refreshes the bar.
Imports VelroTo.Common
Imports VelroTo.Advantech
Imports PhoneBOX.Audio
Imports System.Math


Public MustInherit Class FormDevices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Raised from Device_RecordingAvailableChange, and only for recordings longer than zero.
    ''' </summary>
    Public Event RecordingAvailable As EventHandler(Of RecordingAvailableEventArgs)

    Private _SelectedDevice As VisualDevice

    ''' <summary>
    ''' Its enumeration order decides which index GetDevice maps to and which device is selected
    ''' after the selected one is removed.
    ''' </summary>
    Private _Devices As New Dictionary(Of VirtualDevice, VisualDevice)
    Private WithEvents _DockableBar As DockableBarSolo
    Private _DeviceClicked As EventHandler(Of PhonecallMouseEventArgs)

    Private WithEvents _CallProvider As CallProvider
    Private _FaderStateChanged As EventHandler(Of FaderStateChangedEventArgs)

    ''' <summary>
    ''' Called only for devices owned by this client, in the Solo flavour or in the XScreen flavour
    ''' when not a buddy; it may return Nothing.
    ''' </summary>
    Protected MustOverride Function CreateAudioDevice(ByVal virtualDevice As VirtualDevice) As AudioDevice

    Public Sub New(ByVal dockableBar As DockableBarSolo, ByVal deviceClicked As EventHandler(Of PhonecallMouseEventArgs), ByVal deviceFaderStateChanged As EventHandler(Of FaderStateChangedEventArgs))
        Me.InitializeComponent()
        _DockableBar = dockableBar
        _DeviceClicked = deviceClicked
        _FaderStateChanged = deviceFaderStateChanged
    End Sub

    Public Property CallProvider() As CallProvider
        Get
            Return _CallProvider
        End Get
        Set(ByVal value As CallProvider)
            _CallProvider = value
        End Set
    End Property

    Private Delegate Sub DeviceDelegate(ByVal virtualDevice As VirtualDevice)

    Private Sub AddDevice(ByVal virtualDevice As VirtualDevice)
        ' Only handsets are shown, unless the provider is in screener mode, which shows every
        ' device; _CallProvider must be set before a non-handset arrives.
        If virtualDevice.Handset OrElse _CallProvider.DeviceMode = CallProvider.DeviceOperationMode.Screener Then
            ' Ids follow the current count, so with two devices shown the new one gets id 3.
            Dim deviceId As Integer = _Devices.Count + 1
            Dim audioDevice As AudioDevice = Nothing
            Dim visualDevice As VisualDevice
            Dim available As Boolean
            If virtualDevice.OwnerId = Globals.ClientGuid Then
                Try
                    If ((Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour) OrElse _
                         (Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour AndAlso _
                         Globals.IsBuddy = False)) Then
                        ' Solo user less strict as there is no concept of buddy
                        audioDevice = CreateAudioDevice(virtualDevice)
                        If audioDevice IsNot Nothing Then audioDevice.OutputDebugAudio = Globals.OutputDebugAudio
                    End If
                Catch exp As Exception
                    VelroTo.Common.Log.General.WriteError("AddDevice - {0}", exp.ToString)
                    audioDevice = Nothing
                    ' A failure to create audio shows an error and adds nothing, so the device
                    ' does not appear at all.
                    BBMessageBox.Show(String.Format(My.Resources.DevicesAddDeviceError, virtualDevice.OwnerIndex, exp.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
            Else
                audioDevice = Nothing
            End If

            ' In screener mode a non-handset is still shown but marked unavailable; only handsets
            ' or producer mode make it available.
            available = (virtualDevice.Handset OrElse _CallProvider.DeviceMode = CallProvider.DeviceOperationMode.Producer)

            visualDevice = New VisualDevice(audioDevice, deviceId, virtualDevice.DeviceTitle, virtualDevice, available)
            visualDevice.Margin = New Padding(3)
            _Devices.Add(virtualDevice, visualDevice)
            FlowLayoutPanelDevices.Controls.Add(visualDevice)

            SetDeviceHandlers(visualDevice, True, available)

            _DockableBar.AddDevice(visualDevice)

            ' A new device takes the selection when none is selected or the selected one is
            ' unavailable, even if the new one is unavailable too.
            If SelectedDevice Is Nothing OrElse Not SelectedDevice.Available Then SelectedVirtualDevice = virtualDevice

        End If
    End Sub

    Private Sub SetDeviceHandlers(ByVal device As VisualDevice, ByVal handle As Boolean)
        ' The two-argument form passes False as availability and is used when detaching handlers.
        SetDeviceHandlers(device, handle, False)
    End Sub

    Private Sub Device_RecordingAvailableChange(ByVal sender As Object, ByVal e As RecordingAvailableEventArgs)
        If e.RecordingLength > TimeSpan.Zero Then
            RaiseEvent RecordingAvailable(sender, e)
        End If
    End Sub

    Private Sub RemoveDevice(ByVal virtualDevice As VirtualDevice)
        Dim visualDevice As VisualDevice = Nothing
        ' A device that was never added, such as a filtered-out non-handset, is ignored.
        If _Devices.TryGetValue(virtualDevice, visualDevice) Then
            FlowLayoutPanelDevices.Controls.Remove(visualDevice)
            SetDeviceHandlers(visualDevice, False)
            _Devices.Remove(virtualDevice)
            ' The bar is rebuilt from the remaining devices instead of removing one entry.
            _DockableBar.Clear()
            For Each remaining As VisualDevice In _Devices.Values
                _DockableBar.AddDevice(remaining)
            Next
            ' When the selected device is removed, the selection moves to the first remaining
            ' device in dictionary order, or is cleared when none remain.
            If SelectedDevice Is Nothing OrElse virtualDevice Is SelectedDevice.VirtualDevice Then
                SelectedVirtualDevice = Nothing
                For Each device As VirtualDevice In _Devices.Keys
                    SelectedVirtualDevice = device
                    Exit For
                Next
            End If
            ' Disposed last, after the selection setter has cleared its indicator while the
            ' control was still alive.
            visualDevice.Dispose()
        End If
    End Sub

    Public Sub RemoveDevices()
        ' Copied first because the dictionary is cleared before the controls are disposed.
        Dim removed As New List(Of VisualDevice)(_Devices.Values)
        For Each visualDevice As VisualDevice In removed
            FlowLayoutPanelDevices.Controls.Remove(visualDevice)
            SetDeviceHandlers(visualDevice, False)
        Next
        _Devices.Clear()
        _DockableBar.Clear()
        SelectedVirtualDevice = Nothing
        For Each visualDevice As VisualDevice In removed
            visualDevice.Dispose()
        Next
    End Sub

    Public ReadOnly Property SelectedDevice() As VisualDevice
        Get
            Return _SelectedDevice
        End Get
    End Property

    Public Property SelectedVirtualDevice() As VirtualDevice
        Get
            If _SelectedDevice Is Nothing Then Return Nothing
            Return _SelectedDevice.VirtualDevice
        End Get
        Set(ByVal value As VirtualDevice)
            Dim visualDevice As VisualDevice = Nothing
            If value IsNot Nothing Then
                ' The value must already be a key; an unknown device throws KeyNotFoundException.
                visualDevice = _Devices(value)
            End If

            If _SelectedDevice IsNot Nothing Then _SelectedDevice.SelectedDeviceIndicatorVisible = False
            _SelectedDevice = visualDevice
            If _SelectedDevice IsNot Nothing Then _SelectedDevice.SelectedDeviceIndicatorVisible = True

            ' The bar is refreshed on every assignment, including Nothing or an unchanged device.
            _DockableBar.UpdateDevices()
        End Set
    End Property

    Private Sub FormDevices_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        For Each visualDevice As VisualDevice In _Devices.Values
            visualDevice.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Returns the device at a zero-based position in dictionary order: index 1 gives the second
    ''' entry, and an index past the end gives Nothing.
    ''' </summary>
    Public Function GetDevice(ByVal deviceIndex As Integer) As VirtualDevice

        Dim x As Integer
        For Each device As VisualDevice In _Devices.Values
            If x = deviceIndex Then
                Return device.VirtualDevice
            Else
                x += 1
            End If
        Next

        Return Nothing

    End Function
    Public Function GetFirstPlayableDevice() As VirtualDevice

        For Each device As VisualDevice In _Devices.Values
            ' Devices without audio fail this test, because TypeOf on Nothing is False, so only a
            ' device with a MediaSuite audio device is returned.
            If TypeOf (device.AudioDevice) Is PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite Then
                Return device.VirtualDevice
            End If
        Next

        Return Nothing

    End Function


    Public Sub _CallProvider_DeviceAdded(ByVal sender As Object, ByVal e As DeviceEventArgs) Handles _CallProvider.DeviceAdded
        If Me.InvokeRequired Then
            ' Invoke blocks the provider's thread until the device is added, so events are handled
            ' in the order they arrive.
            Me.Invoke(New DeviceDelegate(AddressOf AddDevice), e.VirtualDevice)
        Else
            AddDevice(e.VirtualDevice)
        End If

    End Sub

    Private Sub _CallProvider_DeviceRemoved(ByVal sender As Object, ByVal e As DeviceEventArgs) Handles _CallProvider.DeviceRemoved
        If Me.InvokeRequired Then
            Me.Invoke(New DeviceDelegate(AddressOf RemoveDevice), e.VirtualDevice)
        Else
            RemoveDevice(e.VirtualDevice)
        End If
    End Sub

    Public ReadOnly Property Devices() As Dictionary(Of VirtualDevice, VisualDevice)
        Get
            Return _Devices
        End Get
    End Property

    Private Sub _DockableBar_CursorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DockableBar.CursorChanged
        ' Mirrors the bar's cursor so a busy cursor set there also shows over this panel.
        Me.Cursor = _DockableBar.Cursor
    End Sub
End Class
