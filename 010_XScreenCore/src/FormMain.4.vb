' Builds the main window's runtime state once the call provider is available. It reaches that
' state by one of two paths: in server mode, ServerLoadComplete wires the local call provider; in
' buddy mode, BuddyConnectToMaster and ConnectMainApp retry a remoting connection to the master.
' Both paths end in LoadComplete, which refills the phonebook and adds remote control interfaces.
' The form keeps several pieces of state that these steps pass between them: _Client,
' _CallProvider, the dock forms, and the cancel flags. Dock layouts come from a saved XML file or
' from an embedded default chosen by screen aspect ratio. Events raised off the UI thread are
' marshalled back with Invoke or BeginInvoke.
Imports VelroTo.Common
Imports VelroTo.Common.BBMessageBox
Imports VelroTo.Common.Settings
Imports PhoneBOX.Audio
Imports PhoneBOX.Audio.MediaSuite
Imports WeifenLuo.WinFormsUI.Docking
Imports System.IO
Imports System.Xml
Imports VelroTo.Advantech
Imports System.Net

Partial Public MustInherit Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Class member definitions "

#End Region

#Region " Events "
    ''' <summary>
    ''' Marks a recording as downloaded and re-enables its editor menu entry, which is found by
    ''' matching the menu item's Tag against the file path. The enabling goes through BeginInvoke
    ''' because this handler is raised by the remoting client rather than by the form.
    ''' </summary>
    Private Sub _Client_CallRecordingAvailable(ByVal wavFn As String, ByVal recordingGuid As Guid) Handles _Client.CallRecordingAvailable
        If _RecordingsDownloaded.ContainsKey(wavFn) Then
            _RecordingsDownloaded(wavFn) = True
            For Each dropDownItem As ToolStripDropDownItem In ToolStripButtonEditor.DropDownItems
                If dropDownItem.Tag.ToString = wavFn Then
                    ' Only the first matching menu item is updated. OnCallRecordingDownloaded
                    ' receives the item and the recording id through the object array.
                    Me.BeginInvoke(New OnCallRecordingDownloadedDelegate(AddressOf OnCallRecordingDownloaded), New Object() {dropDownItem, recordingGuid})

                    Exit For
                End If
            Next
        End If

        ' The call log entry is enabled only when the file is actually on disk. A path that is not
        ' tracked in _RecordingsDownloaded still reaches this check.
        If Not (IO.File.Exists(wavFn)) Then Exit Sub

        _CallLogDock.EnableCallLogRecording(recordingGuid)
    End Sub
#End Region

#Region " Methods - Private "
    ''' <summary>
    ''' Called when the connection to the server has been established and the remoting client has confirmed
    ''' the version is ok. Loads the layout and attaches the call provider events.
    ''' </summary>
    Protected Overridable Sub LoadComplete()

        ' The phonebook is refilled and the directory cleared before the remote interfaces are
        ' added, so both are ready whichever path (server or buddy) called in.
        SplashScreen.SetProgress(My.Resources.SplashFillingPhonebook)
        _CallLogDock.RefillPhonebook()
        _DirectoryDock.Clear("")

        'Set Toolbar enabled state
        SetAcceptCallsToolbarIcon()

        'Remote interfaces
        Try

            ' Lite licences get no remote interfaces at all. Otherwise the TCP interface is added
            ' only for a port above zero.
            If Not (Licensing.Lite) Then
                If (Globals.GenericTcpRemoteInterfacePort > 0) Then
                    _RemoteInterfaces.Add(New TcpServerRemoteInterface(Me._CallProvider))
                End If

                ' The default is an empty string, which TryParse rejects. A missing setting
                ' therefore falls through to the device-list branch below.
                Dim elementIpStr As String = IniFile.GetIniSetting(Globals.SettingsInifile, "element", "ip", "")
                Dim elementIp As IPAddress = Nothing
                If (IPAddress.TryParse(elementIpStr, elementIp)) Then
                    Dim elementRemoteInterface As New ElementRemoteInterface(Me._CallProvider, elementIp)

                    Select Case Globals.ApplicationFlavour
                        Case IApplicationType.FunctionalityFlavour.SoloFlavour
                            ' Channels of zero, which is also the default when unset, are skipped.
                            ' For example, channel1=5 with channel2 unset maps only stream 5 to
                            ' device index 0.
                            Dim channel1 As Integer = IniFile.GetIniSetting(Globals.SettingsInifile, "element", "channel1", 0)
                            Dim channel2 As Integer = IniFile.GetIniSetting(Globals.SettingsInifile, "element", "channel2", 0)

                            If (channel1 > 0) Then elementRemoteInterface.AddChannelDeviceMap(channel1, 0)
                            If (channel2 > 0) Then elementRemoteInterface.AddChannelDeviceMap(channel2, 1)

                        Case IApplicationType.FunctionalityFlavour.XScreenFlavour
                            Dim deviceindex As Integer = 0
                            ' deviceindex counts every device in the dictionary's enumeration
                            ' order, including non-matching ones. A mapped stream therefore keeps
                            ' the position of its device. For example, if device 0 is not of that
                            ' audio type and device 1 is, device 1's stream maps to index 1.
                            For Each device As VisualDevice In Me._DevicesDock.Devices.Values
                                Dim lwDevice As AudioRecordLWDeviceMediaSuite = TryCast(device.AudioDevice, AudioRecordLWDeviceMediaSuite)
                                If Not (lwDevice Is Nothing) Then
                                    elementRemoteInterface.AddChannelDeviceMap(AudioRecordLWDeviceMediaSuite.GetLivewireStream(lwDevice.CallerIp), deviceindex)
                                End If

                                deviceindex += 1
                            Next

                    End Select
                    _RemoteInterfaces.Add(elementRemoteInterface)
                Else
                    ' When no element address is configured, only the first entry of the device
                    ' list gets a GPI interface, because of the Exit For. An empty list adds
                    ' nothing.
                    Dim advantechDevices As Dictionary(Of Integer, String) = VelroTo.Advantech.Devices.GetDeviceList()
                    If advantechDevices.Count > 0 Then
                        For Each deviceKey As Integer In advantechDevices.Keys
                            _RemoteInterfaces.Add(New AdvantechGPIRemoteInterface(Me._CallProvider, deviceKey, advantechDevices(deviceKey)))
                            Exit For
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ' Failures are logged and swallowed, so a broken interface never stops the rest of
            ' LoadComplete, such as the silent-mode warning.
            Log.General.WriteError("Adding remote interfaces - {0}", ex.ToString)
        End Try

        ' Advise if running in silent mode
        If Globals.AudioControl.Type = AudioControl.AudioControlType.TypeSilentMode Then
            ' The warning is suppressed only for a buddy licence that also has MaxDevices = 0. The
            ' literal "Solo" in the resource text is replaced by the running application's title.
            If Not Licensing.Buddy OrElse Not Licensing.MaxDevices = 0 Then
                BBMessageBox.Show(Me, (My.Resources.AudioSilentMode.Replace("Solo", Globals.ApplicationTitle)), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

#Region " Windows Layout Methods "

    ''' <summary>
    ''' Closes the call log, chat, call details, lines and devices docks and clears their fields.
    ''' The directory, clock, web and image docks are left as they are.
    ''' </summary>
    Private Sub ClearDockForms()
        If Not (Me._CallLogDock Is Nothing) Then
            Me._CallLogDock.Close()
            Me._CallLogDock = Nothing
        End If

        If Not (Me._ChatDock Is Nothing) Then
            Me._ChatDock.Close()
            Me._ChatDock = Nothing
        End If

        If Not (Me._CallDetailsDock Is Nothing) Then
            Me._CallDetailsDock.Close()
            Me._CallDetailsDock = Nothing
        End If

        If Not (Me._LinesDock Is Nothing) Then
            Me._LinesDock.Close()
            Me._LinesDock = Nothing
        End If

        If Not (Me._DevicesDock Is Nothing) Then
            Me._DevicesDock.Close()
            Me._DevicesDock = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the dock layout from a saved XML file, or from a default chosen by GetScreenLayout
    ''' when the name is the default name or the file is missing. The Finally block always disables
    ''' user docking, resumes layout and restores the cursor, even if loading throws.
    ''' </summary>
    Private Sub LoadDockForms(ByVal filename As String, ByVal numLines As Integer)
        Try
            Cursor.Current = Cursors.WaitCursor

            Me.SuspendLayout()

            'Detach all container forms temporarily
            Dim boundForms(DockPanelMain.Contents.Count - 1) As DockContent
            ' The contents are copied to an array first because clearing DockPanel removes each
            ' form from the Contents collection being enumerated. Detaching lets LoadFromXml
            ' re-attach each form through DeserializeDockContent.
            DockPanelMain.Contents.CopyTo(boundForms, 0)
            For Each boundForm As DockContent In boundForms
                boundForm.DockPanel = Nothing
            Next

            If (filename <> Globals.DEFAULTLAYOUTNAME) AndAlso (File.Exists(filename)) Then
                Dim fInfo As New FileInfo(filename)

                'Load the layout from file
                _CurrentLayout = fInfo.Name.Substring(0, fInfo.Name.Length - fInfo.Extension.Length)
                ' _CurrentLayout holds the file name without its extension; for example,
                ' "Room.xml" becomes "Room". An empty value marks the built-in default.
                DockPanelMain.LoadFromXml(filename, New DeserializeDockContent(AddressOf DeserializeDockContent))

                Try
                    Dim xmlDoc As XmlDocument = New XmlDocument()
                    ' Leaving the resolver unset stops the document from fetching external DTDs or
                    ' entities while the comments are read.
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(filename)
                    For Each node As XmlNode In xmlDoc.ChildNodes
                        ' A top-level XML comment containing the position flag carries an x
                        ' coordinate. The first screen whose bounds contain that x, at the
                        ' screen's own working-area top, becomes _startScreen. A non-numeric value
                        ' makes Convert throw, which is logged as a warning, and the layout
                        ' already loaded stays in place.
                        If node.NodeType = XmlNodeType.Comment AndAlso node.InnerText.Contains(My.Resources.PositionFlag) Then
                            Dim tmp As String = node.InnerText.Replace(My.Resources.PositionFlag, String.Empty)
                            Dim screenx As Integer = Convert.ToInt32(tmp)
                            For Each candidateScreen As Screen In Screen.AllScreens
                                If candidateScreen.Bounds.Contains(screenx, candidateScreen.WorkingArea.Y) Then
                                    Log.General.WriteLine("Setting application to display on {0}", candidateScreen.DeviceName)
                                    _startScreen = candidateScreen
                                    Exit For
                                End If
                            Next

                            Exit For
                        End If
                    Next
                Catch
                    Log.General.WriteWarning("Error when attempting to set XScreen monitor")
                End Try
            Else
                _CurrentLayout = ""

                'Use default layout
                Using memStream As New IO.MemoryStream(GetScreenLayout(numLines))
                    If Not (memStream Is Nothing) Then
                        DockPanelMain.LoadFromXml(memStream, New DeserializeDockContent(AddressOf DeserializeDockContent))
                    Else
                        ' Show all docked panels without load of xml.
                        _CallLogDock.Show(Me.DockPanelMain)
                        _ChatDock.Show(Me.DockPanelMain)
                        _CallDetailsDock.Show(Me.DockPanelMain)
                        _LinesDock.Show(Me.DockPanelMain)
                        _DevicesDock.Show(Me.DockPanelMain)
                        _DirectoryDock.Show(Me.DockPanelMain)
                        _ClockDock.Show(Me.DockPanelMain, DockState.DockRight)
                        _WebDock.Show(Me.DockPanelMain, DockState.DockRight)
                        _ImageDock.Show(Me.DockPanelMain, DockState.DockRight)
                    End If
                End Using

                ' Only the default-layout branch applies this scrollbar reset.
                If Me._LinesDock.Visible = True Then
                    ' Lines dock sometimes loads its savedstate with hbar visible 
                    ' even though the forms size is greater than what it needs to 
                    ' display all lines. Toggling the scroll property manually takes 
                    ' care of this, most likely some windows weirdness.
                    Me._LinesDock.FlowLayoutPanelLines.AutoScroll = False
                    Me._LinesDock.FlowLayoutPanelLines.AutoScroll = True
                End If
            End If

            ' A bit hacky: show the directory form but move it to the phonebook
            ' pane and set its dock vaue back to Fill. This form is not shown
            ' like the other forms as its initial property is to hide on 
            ' startup. Can't modify this through the designer as this causes
            ' showing and hiding during design, which doesn't like code being 
            ' dynamically added at runtime by users (audio device table) in 
            ' another form. When the application layout is saved and reloaded 
            ' with this same form, there are exceptions in trying to restore 
            ' the form state based on the filenames (without extension). It's 
            ' possible the non-static filenames causes some problems - leading
            ' to return to the old method that is known to work and avoid further
            ' development time with DockPanel which may not be necessary for 
            ' this release. 
            Try
                ' The directory dock is placed only if the layout did not already attach it. It is
                ' put into the call log's pane so that the two share one tab group.
                If _DirectoryDock.DockPanel Is Nothing Then
                    _DirectoryDock.Show(Me.DockPanelMain)
                    _DirectoryDock.Pane = _CallLogDock.Pane
                    _DirectoryDock.Dock = DockStyle.None
                End If
            Catch ex As Exception
                Log.General.WriteWarning("Directory dock positioning - {0}", ex.ToString)
            End Try
        Finally
            DockPanelMain.AllowEndUserDocking = False

            Me.ResumeLayout()

            'Restore cursor
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Picks an embedded default layout from the primary screen's reduced aspect ratio and from
    ''' whether there are more than six lines. Solo always uses one fixed layout. For 1024x768 the
    ''' greatest common divisor is 256, giving 4:3 and, because the width is not above 1024, the
    ''' "lo" layout. For 1920x1080 it is 120, giving 16:9.
    ''' </summary>
    Private Function GetScreenLayout(ByVal numLines As Integer) As Byte()
        If (Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour) Then Return My.Resources.DefaultLayout

        Try
            ' Manage the screen properties for anything other than xscreen
            Dim hcf As Integer = GetGreatestCommonDivisor(Screen.PrimaryScreen.Bounds.Height, Screen.PrimaryScreen.Bounds.Width)
            Dim widthRatio As Double = Screen.PrimaryScreen.Bounds.Width / hcf
            Dim heightRatio As Double = Screen.PrimaryScreen.Bounds.Height / hcf

            Log.General.WriteLine("Primary screen aspect ratio detected as {0}:{1}, width={2}, height={3}", Screen.PrimaryScreen.Bounds.Width / hcf, Screen.PrimaryScreen.Bounds.Height / hcf, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)

            ' Any ratio with no match here, such as 1366x768 (divisor 2, ratio 683:384), falls
            ' through to the 5:4 six-line layout, even when there are more than six lines.
            ' Exceptions return that same layout.
            If numLines <= 6 Then
                If widthRatio = 4 And heightRatio = 3 Then
                    If Screen.PrimaryScreen.Bounds.Width > 1024 Then
                        Log.General.WriteLine("Selecting default 4.3.hi.6")
                        Return My.Resources._4_3_hi_6
                    Else
                        Log.General.WriteLine("Selecting default 4.3.lo.6")
                        Return My.Resources._4_3_lo_6
                    End If
                ElseIf widthRatio = 5 And heightRatio = 4 Then
                    Log.General.WriteLine("Selecting default 5.4.lohi.6")
                    Return My.Resources._5_4_lohi_6
                ElseIf widthRatio = 16 And heightRatio = 9 Then
                    Log.General.WriteLine("Selecting default 16.9.lohi.6")
                    Return My.Resources._16_9_lohi_6
                End If

            ElseIf numLines > 6 Then
                If widthRatio = 4 And heightRatio = 3 Then
                    If Screen.PrimaryScreen.Bounds.Width > 1024 Then
                        Log.General.WriteLine("Selecting default 4.3.hi.12")
                        Return My.Resources._4_3_hi_12
                    Else
                        Log.General.WriteLine("Selecting default 4.3.lo.12")
                        Return My.Resources._4_3_lo_12
                    End If
                ElseIf widthRatio = 5 And heightRatio = 4 Then
                    Log.General.WriteLine("Selecting default 5.4.lohi.12")
                    Return My.Resources._5_4_lohi_12
                ElseIf widthRatio = 16 And heightRatio = 9 Then
                    Log.General.WriteLine("Selecting default 5.4.lohi.6")
                    Return My.Resources._16_9_lohi_12
                End If

            End If

            ' use the 5.4 layout for all other sizes
            Log.General.WriteLine("Could not find a layout match - selecting default 5.4.lohi.6")
            Return My.Resources._5_4_lohi_6

        Catch ex As Exception
            Log.General.WriteError("An error occurred trying to determine the correct layout to use - selecting default 5.4.lohi.6 - {0}", ex.Message)
            Return My.Resources._5_4_lohi_6
        End Try
    End Function

    ''' <summary>
    ''' Euclid's algorithm by recursion. For example, (1080, 1920) becomes (1920, 1080), then (1080,
    ''' 840), (840, 240), (240, 120) and (120, 0), returning 120. The recursion stops when b reaches
    ''' zero.
    ''' </summary>
    Private Function GetGreatestCommonDivisor(ByVal a As Integer, ByVal b As Integer) As Integer
        Dim r As Integer

        If b = 0 Then
            Return a
        Else
            r = a Mod b
            Return GetGreatestCommonDivisor(b, r)
        End If
    End Function

#End Region

#Region " Connection to master application "

    ''' <summary>
    ''' The splash is created only once by ShowSplash(), but CancelVisible is reapplied on every
    ''' call.
    ''' </summary>
    Private Sub ShowSplash(ByVal cancelVisible As Boolean)
        ShowSplash()
        Globals.SplashScreen.CancelVisible = cancelVisible
    End Sub

    Private Sub ShowSplash()
        If (Globals.SplashScreen Is Nothing) Then
            Globals.SplashScreen = New SplashScreen
            Globals.SplashScreen.BackgroundImage = Globals.SplashBackground
            Globals.SplashScreen.Show(Me)
            Globals.SplashScreen.Refresh()
            ' Pushes the newly shown splash window to the top of the z-order.
            Globals.BringToFront(Globals.SplashScreen.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Each pass creates a fresh remoting client and waits up to three seconds for its connected
    ''' signal. On timeout the client is disposed and the loop retries, unless the CancelConnection
    ''' event has set _CancelConnection. In that case the reason is shown for three seconds and an
    ''' OperationCanceledException ends the application.
    ''' </summary>
    Private Sub BuddyConnectToMaster()
        Try
            Dim mainPort As Integer = IniFile.GetIniSetting(Globals.SettingsInifile, "buddy", "port", Globals.BuddyPort)
            ShowSplash()

            Do
                SplashScreen.SetProgress(String.Format(My.Resources.SplashBuddyConnecting, _MasterIp))
                System.Windows.Forms.Application.DoEvents()

                _Client = CreateRemotingClient(_MasterIp, mainPort)
                _CallProvider = _Client.ClientEvents
                ' The devices dock receives the provider straight away. The other docks get it
                ' only later, in ClientLoadComplete.
                Me._DevicesDock.CallProvider = _CallProvider

                SplashScreen.SetProgress(String.Format(My.Resources.SplashBuddyWaitingConnect, _MasterIp))
                System.Windows.Forms.Application.DoEvents()
                'and now wait for the connection ack event ...
                If Not (_Client.Connected.WaitOne(3000)) Then
                    If (_CancelConnection) Then
                        SplashScreen.SetProgress(_CancelReason)
                        System.Threading.Thread.Sleep(TimeSpan.FromSeconds(3))
                    Else
                        Log.General.WriteWarning("Connected confirmation not received")
                    End If

                    Try
                        _Client.Dispose()
                        _Client = Nothing
                    Catch ex As Exception
                    End Try

                    If (_CancelConnection) Then
                        Log.General.WriteError("Connection attempt cancelled - " & _CancelReason)
                        Throw New OperationCanceledException(_CancelReason)
                    End If
                Else
                    ' A version mismatch leaves _BuddyMainConnectionOk False and clears
                    ' SignalRestart. Exit Sub still runs the Finally block, but ClientLoadComplete
                    ' is skipped, leaving ConnectMainApp to wait for the user.
                    _BuddyMainConnectionOk = _Client.VersionOk
                    If Not (_Client.VersionOk) Then
                        SplashScreen.SetProgress(String.Format(My.Resources.BuddyVersionMismatch, _MasterIp))
                        Globals.SignalRestart = False
                        Exit Sub
                    Else
                        Exit Do
                    End If
                End If
            Loop
        Catch ocex As OperationCanceledException
            ApplicationExit()
        Catch rcex As RemotingClient.ShowSettingsException
            ' A ShowSettingsException from the client opens the buddy settings dialog, which
            ' always ends the application.
            ShowSettings()
        Catch ex As Exception
            Log.General.WriteWarning("An error occurred connecting to the master - {0}", ex.Message)
            _BuddyMainConnectionOk = False
        Finally
            'If not trying to reconnect and failed, base licensing info will be
            'Nothing. Must recovery more robustly than continueing.
            If (_BuddyMainConnectionOk) Then ClientLoadComplete()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the settings dialog on the buddy page with focus on the main address box. OK requests
    ''' a restart through SignalRestart. The application then exits on every outcome.
    ''' </summary>
    Protected Overridable Sub ShowSettings()
        Using formSettings As New DialogSettings
            formSettings.StartPosition = FormStartPosition.CenterScreen
            formSettings.radioBtnBuddy.Checked = True
            CType(formSettings.SettingsControls(SettingsPageType.Buddy), SettingsBuddy).TextBoxMainSolo.Focus()
            If (formSettings.ShowDialog(Me) = DialogResult.OK) Then
                Globals.SignalRestart = True
            End If

            ApplicationExit()
        End Using
    End Sub

    ''' <summary>
    ''' Server-mode completion. It hands the server's call provider to every dock and subscribes to
    ''' buddy connection and music-on-hold anomaly events. It then initialises devices, creates
    ''' providers and runs LoadComplete, in that order.
    ''' </summary>
    Private Sub ServerLoadComplete()
        _CallProvider = _Server.CallProvider

        _CallLogDock.CallProvider = _CallProvider
        _DirectoryDock.CallProvider = _CallProvider
        _CallDetailsDock.CallProvider = _CallProvider
        _ChatDock.CallProvider = _CallProvider
        _ClockDock.CallProvider = _CallProvider
        _DevicesDock.CallProvider = _CallProvider
        _LinesDock.CallProvider = _CallProvider

        AddHandler CType(_CallProvider, CallProviderServer).BuddyConnection, New CallProviderServer.BuddyConnectionEventHandler(AddressOf Me.Server_BuddyConnected)
        AddHandler CType(_CallProvider, CallProviderServer).MOHAnomalyNotification, New CallProviderServer.MOHAnomalyNotificationEventHandler(AddressOf Me.OnMOHAnomalyNotification)

        Me.ToolStripButtonDemo.Visible = Globals.Demo

        'Correct old call log lengths which may be wrong
        XScreen.Core.Data.[Call].FixCallLogLengths(Data.CoreDataProvider.DataGroup)

        'A lot happens in the private constructor for the Server provider that 
        'goes belly-up if the modulation provider enumerates the incorrect amount
        'of modulation sources. This means that the constructor is private and not
        'run until InitServerCards is called from the ClientCallLogProvider.CreateCallProviders
        'method. 

        Try
            ' If device initialisation fails, the splash is hidden, the error is reported and
            ' InitServerDevicesFailed is called. The method then returns before CreateProviders
            ' and LoadComplete run.
            CType(_CallProvider, CallProviderServer).InitServerDevices()
        Catch ex As Exception
            SplashScreen.HideSplash()
            Log.General.WriteError("Initalizing devices - {0}", ex.ToString)
            BBMessageBox.Show(String.Format(My.Resources.ErrorInitDevices, ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            InitServerDevicesFailed()
            Exit Sub
        End Try

        _Server.CallProvider.CreateProviders()

        LoadComplete()

        SplashScreen.SetProgress("")
    End Sub

    ''' <summary>
    ''' Buddy-mode completion. It hides the account and licence menu items and gives the connected
    ''' provider to the docks. The data group is switched to the provider's SoloGroup before
    ''' LoadComplete refills the phonebook.
    ''' </summary>
    Private Sub ClientLoadComplete()
        Me.AccountSettingsToolStripMenuItem.Visible = False
        LoadNewLicenseToolStripMenuItem.Visible = False
        _CallLogDock.CallProvider = _CallProvider
        _DirectoryDock.CallProvider = _CallProvider
        _CallDetailsDock.CallProvider = _CallProvider
        _ChatDock.CallProvider = _CallProvider
        _ClockDock.CallProvider = _CallProvider
        _LinesDock.CallProvider = _CallProvider

        Data.CoreDataProvider.DataGroup = _CallProvider.SoloGroup
        Me.ToolStripButtonDemo.Visible = _CallProvider.DemoMode

        LoadComplete()
    End Sub
#End Region

#Region " Disconnect buddy "
    ''' <summary>
    ''' Invoke blocks the calling thread until the menu has been updated on the UI thread.
    ''' </summary>
    Private Sub Server_BuddyConnected(ByVal buddy As CallProviderClientProxy, ByVal connected As Boolean)
        Me.Invoke(New ServerBuddyConnectedDelegate(AddressOf ServerBuddyConnected), New Object() {buddy, connected})
    End Sub

    ''' <summary>
    ''' A connecting buddy gets a disconnect menu item tagged with its proxy. On disconnect, the
    ''' item whose Tag is that same proxy instance, compared by reference, is removed. Exit For
    ''' stops the enumeration right after the collection changes.
    ''' </summary>
    Private Sub ServerBuddyConnected(ByVal buddy As CallProviderClientProxy, ByVal connected As Boolean)
        If (connected) Then
            Dim tsmi As New ToolStripMenuItem(buddy.Name, Nothing, New EventHandler(AddressOf DisconnectBuddyToolStripMenuItem_Click))
            tsmi.Tag = buddy
            Me.DisconnectBuddyToolStripMenuItem.DropDownItems.Add(tsmi)
        Else
            For Each tsmi As ToolStripMenuItem In Me.DisconnectBuddyToolStripMenuItem.DropDownItems
                If Not (tsmi.Tag Is buddy) Then Continue For
                Me.DisconnectBuddyToolStripMenuItem.DropDownItems.Remove(tsmi)
                Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' The menu item's Tag holds the buddy proxy set in ServerBuddyConnected. Errors from the
    ''' disconnect are only logged.
    ''' </summary>
    Private Sub DisconnectBuddyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim tsmi As ToolStripMenuItem = sender
            _Server.CallProvider.DisconnectBuddy(tsmi.Tag, False)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs on the UI thread through BeginInvoke from _Client_CallRecordingAvailable.
    ''' </summary>
    Private Sub OnCallRecordingDownloaded(ByVal arg As Object, ByVal recordingGuid As Guid)
        CType(arg, ToolStripDropDownItem).Enabled = True
        _CallLogDock.EnableCallLogRecording(recordingGuid)
    End Sub

    ''' <summary>
    ''' Only records the request. BuddyConnectToMaster checks these fields after its next
    ''' three-second wait times out.
    ''' </summary>
    Private Sub _Client_CancelConnection(ByVal message As String) Handles _Client.CancelConnection
        _CancelConnection = True
        _CancelReason = message
    End Sub

    Private Sub _Client_UserCancelAppStartup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Client.UserCancelAppStartup
        ApplicationExit()
    End Sub

    ''' <summary>
    ''' After the first connection attempt, this method polls the splash every 500 ms until the
    ''' connection and version are both good. The OrElse means VersionOk is read only once the
    ''' connection flag is True. It exits the application on cancel or restart, and opens settings
    ''' if the user asks. Every fifth tick, about every 2.5 seconds, the splash is brought to the
    ''' front.
    ''' </summary>
    Private Sub ConnectMainApp()
        BuddyConnectToMaster()

        Dim tickCount As Integer = 0
        While Not (_BuddyMainConnectionOk) OrElse (Not (_Client.VersionOk))
            If (Globals.SplashScreen.Cancel) OrElse (Globals.SignalRestart) Then
                ApplicationExit()
                Exit While
            ElseIf (Globals.SplashScreen.Settings) Then
                ShowSettings()
                Exit While
            Else
                Application.DoEvents()
                Threading.Thread.Sleep(500)
                tickCount += 1
                If (tickCount Mod 5) = 0 Then SplashScreen.BringToFront()
            End If
        End While
    End Sub

    ''' <summary>
    ''' Dialing is skipped silently when the selected device has reached its maximum number of
    ''' sessions.
    ''' </summary>
    Private Sub Dial(ByVal line As VirtualLine, ByVal number As String)
        If _DevicesDock.SelectedDevice.VirtualDevice.HasMaxSessions Then Exit Sub

        _DevicesDock.SelectedDevice.VirtualDevice.Dial(line, number, Globals.AudioControl.DefaultCodec)
    End Sub

    ''' <summary>
    ''' When the device already has a session, a DTMF prompt replaces dialing. In Solo it appears
    ''' only for that audio device type; in XScreen, only for non-Lite licences. The prompt is
    ''' opened through BeginInvoke, so it shows after the current event finishes. Otherwise a free
    ''' dial line is requested, and a message is shown if none is left.
    ''' </summary>
    Private Sub Dial(ByVal device As VisualDevice)
        If device.VirtualDevice.PhonecallSessions.Count > 0 Then
            If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour AndAlso TypeOf (device.AudioDevice) Is AudioDeviceMediaSuite Then
                BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf ShowDtmfPromptSolo))
            ElseIf (Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour) AndAlso Not (Licensing.Lite) Then
                BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf ShowDtmfPromptXScreen))
            End If
        Else
            Dim vl As VirtualLine = _CallProvider.GetFreeDialLine()
            If Not (vl Is Nothing) Then
                Dial(device.VirtualDevice, vl)
            Else
                BBMessageBox.Show(Me, My.Resources.DialNoFreeLines, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses whichever device is selected when the deferred call runs. The cast expects that
    ''' device's audio device to be of the type checked in Dial.
    ''' </summary>
    Private Sub ShowDtmfPromptSolo()
        Using formDialerDtmf As New DialogDtmf(CType(_DevicesDock.SelectedDevice.AudioDevice, AudioDeviceMediaSuite))
            formDialerDtmf.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ShowDtmfPromptXScreen()
        Using formDialerDtmf As New DialogDtmf(_DevicesDock.SelectedDevice.VirtualDevice)
            formDialerDtmf.ShowDialog(Me)
        End Using
    End Sub

#End Region

End Class
