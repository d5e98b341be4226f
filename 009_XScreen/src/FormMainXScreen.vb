' Adapts the main form to XScreen, with each override of a FormMain hook choosing Nx- or Vx-based
' classes from the global provider flags. It handles remoting, license id, settings, local IP and
' device creation. The title bar and the call log hold label are rebuilt on load and whenever the
' provider reports a mode selection. The director name from HandsetDeviceAdded feeds the next
' rebuild. Toolbar buttons go to the provider as director button presses. Provider button-state
' events come back, are marshalled to the UI thread, and recolour those buttons.
Imports XScreen.Core

Imports System.Net
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports VelroTo.Net
Imports VelroTo.Common.Forms
Imports System.Security.Cryptography
Imports VelroTo.VX

Public Class FormMainXScreen
    Inherits FormMain

    ''' <summary>
    ''' When neither Vx nor Nx is flagged, no client is created and Nothing is returned.
    ''' </summary>
    Protected Overrides Function CreateRemotingClient(ByVal server As String, ByVal port As Integer) As RemotingClient
        If Globals.VxBasedCallProvider Then
            Return New RemotingClientVx(Me, server, port, New CallProvider.DialResultDelegate(AddressOf OnDialResult))
        ElseIf Globals.NxBasedCallProvider Then
            Return New RemotingClientNx(Me, server, port, New CallProvider.DialResultDelegate(AddressOf OnDialResult))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' With neither flag set, _Server is left untouched.
    ''' </summary>
    Protected Overrides Sub InitRemotingServer(ByVal port As Integer)
        If Globals.VxBasedCallProvider Then
            _Server = New RemotingServerVx(Me, port, New CallProvider.DialResultDelegate(AddressOf OnDialResult))
        ElseIf Globals.NxBasedCallProvider Then
            _Server = New RemotingServerNx(Me, port, New CallProvider.DialResultDelegate(AddressOf OnDialResult))
        End If
    End Sub

    Protected Overrides Function CreateFormDevices() As FormDevices
        ' No fader state handler is passed, only the device click handler.
        Return New FormDevicesXScreen(_DockableBar, AddressOf Device_Clicked, Nothing)
    End Function

    Protected Overrides Sub InitServerDevicesFailed()
        ApplicationExit()
    End Sub

    ''' <summary>
    ''' The iQ provider uses a Vx-family license id; an unlisted provider gives Nothing.
    ''' </summary>
    Protected Overrides Function GetLicenseId() As ILicenseId
        Select Case Globals.CallProvider
            Case IApplicationType.CallProvider.Nx
                Return New LicenseIdNx()
            Case IApplicationType.CallProvider.iQ
                Return New LicenseIdVxIq
            Case IApplicationType.CallProvider.Vx
                Return New LicenseIdVx
            Case IApplicationType.CallProvider.HX6
                Return New LicenseIdHX6
            Case Else
                Return Nothing
        End Select
    End Function

    Protected Overrides Sub ShowSettings()
        MyBase.ShowSettings()
    End Sub

    Public Overrides Sub GeneralSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A new dialog is built on each click. The XScreen page gets the provider's show/director
        ' or studio/show lists first, then its parameterless Initialise, before the dialog is
        ' shown.
        _SettingsDialog = New DialogSettings
        If Globals.NxBasedCallProvider Then
            CType(_SettingsDialog.SettingsControls(SettingsPageType.XScreenSettings), SettingsXScreen).Initialise(Nx._Shows, Nx._DirectorsAll)
        ElseIf Globals.VxBasedCallProvider Then
            CType(_SettingsDialog.SettingsControls(SettingsPageType.XScreenSettings), SettingsXScreen).Initialise(Vx.AllStudios, Vx.AllShows)
        End If
        CType(_SettingsDialog.SettingsControls(SettingsPageType.XScreenSettings), SettingsXScreen).Initialise()
        ShowSettingsDialog()
    End Sub

    ''' <summary>
    ''' Local IP priority: an explicit "localip" setting, parsed directly, where a malformed value
    ''' throws. Next, a "localConnection" name resolved to an IPv4 address. Last, the first
    ''' available network adapter. With no adapters at all it throws.
    ''' </summary>
    Protected Overrides Function ConfigureLocalIp() As Boolean
        Dim connection = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, Globals.SettingsKey, "localip", "")
        If String.IsNullOrEmpty(connection) Then
            connection = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, Globals.SettingsKey, "localConnection", "")
            Dim address As IPAddress = Nothing
            If Not String.IsNullOrEmpty(connection) Then address = Helper.LookupLocalIp4(connection)
            If address Is Nothing Then
                Dim adapters = Helper.GetAvailableNetworkAdapters()
                If adapters.Count = 0 Then
                    Throw New ApplicationException("No available network connections were found.")
                End If
                ' The loop returns on its first entry, so only the first adapter in the
                ' dictionary's enumeration order is used.
                For Each a In adapters.Values
                    Globals.SetLocalIp(a)
                    Return True
                Next
                Return False
            Else
                Globals.SetLocalIp(address)
                Return True
            End If
        Else
            Globals.SetLocalIp(IPAddress.Parse(connection))
            Return True
        End If
    End Function

    Protected Overrides Function CallExistsOnLocalDevice() As Boolean
        ' No calls are held on local devices, so the base form never finds one to close.
        Return False
    End Function

    Protected Overrides Sub CloseCallsOnLocalDevices()
        'Nothing to do
    End Sub

    ''' <summary>
    ''' Returns the name of the first device flagged as a handset, or "Talent" when none is.
    ''' </summary>
    Private Function GetHandsetNxHandsetName(ByVal callProvider As CallProvider) As String
        Dim handsetName = "Talent"
        For Each d In callProvider.Devices
            If d.Value.Handset Then
                handsetName = d.Value.DeviceName
                Exit For
            End If
        Next
        Return handsetName
    End Function

    Protected Overrides Sub LoadComplete()
        MyBase.LoadComplete()
        ConfigureTitleBarAndCallLogScreen()
    End Sub
    Private _DirectorName As String
    ''' <summary>
    ''' The stored name is used in the Nx client title only at the next title rebuild; this handler
    ''' does not refresh the title.
    ''' </summary>
    Private Sub HandsetDeviceAdded(ByVal directorName As String) Handles _CallProvider.HandsetDeviceAdded
        _DirectorName = directorName
    End Sub

    Private Sub XScreeModeSelected(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.XScreeModeSelected
        ' Invoke runs the update synchronously on the UI thread before the handler returns.
        Invoke(New MethodInvoker(AddressOf ConfigureTitleBarAndCallLogScreen))
    End Sub

    Private Sub ConfigureTitleBarAndCallLogScreen()
        ConfigureTitleBar()
        _CallDetailsDock.SetScreenHoldLabel(_CallProvider.HandsetMode, _CallProvider.ScreenButtonVisible())
    End Sub

    ''' <summary>
    ''' The mode part is "/ " plus the mode's resource text, and stays empty for any mode not
    ''' listed. The Nx client prefers the stored director name over the handset device name.
    ''' </summary>
    Private Sub ConfigureTitleBar()
        If _CallProvider Is Nothing Then Return
        Dim titleName = String.Empty

        Dim modeName As String = String.Empty

        Select Case _CallProvider.DeviceMode
            Case CallProvider.DeviceOperationMode.FullControl
                modeName = "/ " & My.Resources.ModeFullControl
            Case CallProvider.DeviceOperationMode.Producer
                modeName = "/ " & My.Resources.ModeProducer
            Case CallProvider.DeviceOperationMode.Screener
                modeName = "/ " & My.Resources.ModeScreener
        End Select

        If Globals.NxBasedCallProvider Then
            If TypeOf _CallProvider Is CallProviderClient Then
                With CType(_CallProvider, CallProviderClient)
                    titleName = String.Format("{0} / {1} {2}", .ProviderSpecificParameter, IIf(String.IsNullOrEmpty(_DirectorName), GetHandsetNxHandsetName(_CallProvider), _DirectorName), modeName)
                End With
            ElseIf TypeOf _CallProvider Is CallProviderServer Then
                With CType(_CallProvider, CallProviderServer)
                    titleName = String.Format("{0} / {1} {2}", .ProviderSpecificParameter, GetHandsetNxHandsetName(_CallProvider), modeName)
                End With
            End If
        ElseIf Globals.VxBasedCallProvider Then
            If TypeOf _CallProvider Is CallProviderVx Then
                With CType(_CallProvider, CallProviderVx)
                    titleName = String.Format("{0} / {1} {2}", .Vx.Studio.StudioDescription, .SelectedShow, modeName)
                End With
            ElseIf TypeOf _CallProvider Is CallProviderClientVx Then
                With CType(_CallProvider, CallProviderClientVx)
                    titleName = String.Format("{0} {1} ", .ProviderSpecificParameter.ToString, modeName)
                End With
            End If
        End If

        ' Role is "Buddy" or "Master"; the resource format also gets the app name, provider title
        ' and license name.
        Me.Text = String.Format(My.Resources.XScreenFormTitle, "XScreen", IIf(Globals.IsBuddy, "Buddy", "Master").ToString, titleName, Licensing.Name)
    End Sub

    ''' <summary>
    ''' Delay dump is sent pressed on mouse down and released on mouse up, so it stays active while
    ''' the button is held.
    ''' </summary>
    Private Sub ToolStripButtonDelayDump_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStripButtonDelayDump.MouseDown
        PushNxButton(NxDirectorButtonType.DelayDump, True)
    End Sub
    Private Sub ToolStripButtonDelayDump_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStripButtonDelayDump.MouseUp
        PushNxButton(NxDirectorButtonType.DelayDump, False)
    End Sub
    ''' <summary>
    ''' Recording and Next send only a release, one message per click.
    ''' </summary>
    Private Sub ToolStripButtonRecording_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonRecording.Click
        PushNxButton(NxDirectorButtonType.Recording, False)
    End Sub

    Private Sub ToolStripButtonNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonNext.Click
        ' The flag is set before the press is sent.
        _nextClicked = True
        PushNxButton(NxDirectorButtonType.NXNext, False)
    End Sub

    ''' <summary>
    ''' Nx server and client providers forward both type and state. A Vx provider ignores both and
    ''' calls TakeNext. Other provider types do nothing.
    ''' </summary>
    Private Sub PushNxButton(ByVal type As NxDirectorButtonType, ByVal btnDown As Boolean)
        If TypeOf _CallProvider Is CallProviderNx Then
            CType(_CallProvider, CallProviderNx).PushDirectorButton(type, btnDown)
        ElseIf TypeOf _CallProvider Is CallProviderClientNx Then
            CType(_CallProvider, CallProviderClientNx).PushDirectorButton(type, btnDown)
        ElseIf TypeOf _CallProvider Is CallProviderVx Then
            CType(_CallProvider, CallProviderVx).TakeNext()
        End If
    End Sub

    Private Delegate Sub ButtonStateChangedDelegate(ByVal e As ButtonStateChangedEventArgs)
    Private Sub ButtonStateChanged(ByVal sender As Object, ByVal e As ButtonStateChangedEventArgs) Handles _CallProvider.ButtonStateChanged
        ' BeginInvoke queues the update on the UI thread without blocking the provider's event
        ' thread.
        Me.BeginInvoke(New ButtonStateChangedDelegate(AddressOf OnButtonStateChanged), e)
    End Sub

    ''' <summary>
    ''' ButtonInfo is compared as an integer with the director button values. A set state shows the
    ''' highlight colour and a cleared state the XScreen colour; other buttons are ignored.
    ''' </summary>
    Private Sub OnButtonStateChanged(ByVal e As ButtonStateChangedEventArgs)
        Select Case CInt(e.ButtonInfo)
            Case NxDirectorButtonType.DelayDump
                ToolStripButtonDelayDump.BackColor = IIf(e.State, Color.FromArgb(182, 158, 18), VisualLine.XScreenColour)
            Case NxDirectorButtonType.Recording
                ToolStripButtonRecording.BackColor = IIf(e.State, Color.FromArgb(182, 158, 18), VisualLine.XScreenColour)
        End Select
    End Sub


End Class
