' Runs the main window's shutdown, checks the license and first-run settings at startup, and turns
' toolbar, device and line clicks into call actions. Closing happens in two stages. FormClosing
' decides whether to quit, reconnect or stay open; a reconnect is deferred through BeginInvoke and
' Globals.SignalRestart. FormClosed then releases remote interfaces, the call provider, the docks
' and audio. The drop and lock toolbar buttons are one-shot modes mirrored on the dockable bar:
' checking one sets a special cursor, the next device or line click uses it, and
' ClearButtonToggles resets both buttons and the cursors. Saved layouts are dock panel XML files
' kept in the common application data folder.
Imports System.Runtime.Remoting
Imports VelroTo.Common
Imports VelroTo.VX
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Xml
Imports XScreen.Core.Data
Imports VelroTo.Common.Settings.IniFile
Imports PhoneBOX.Audio
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports XScreen.Core.Data.CallCharge

Partial Public MustInherit Class FormMain
    Inherits Form

    Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Once a close has been accepted (_Closing True), later FormClosing events pass straight
        ' through without any prompt.
        If _Closing Then Exit Sub

        ' RestartApplication sets SignalRestart before calling Application.Exit, so the close it
        ' causes returns here with e.Cancel untouched instead of showing the dialog again.
        If Globals.SignalRestart Then Exit Sub
        ' This is set before any dialog is shown, so a nested close raised while a dialog is open
        ' exits at the first check. Its final value comes from e.Cancel at the end.
        _Closing = True

        ' The backup agent is stopped and released before any prompt is shown.
        If _BackupAgent IsNot Nothing Then
            _BackupAgent.StopAgent()
            _BackupAgent = Nothing
        End If

        If _Client IsNot Nothing Then
            If CallExistsOnLocalDevice() Then
                ' The prompt appears only when a remoting client exists and a local device has a
                ' call. Answering No cancels the close at once, without the quit or reconnect
                ' dialog.
                e.Cancel = Not (BBMessageBox.Show(String.Format(My.Resources.CloseConfirm4, ProductName), _
                    ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)
                ' Resetting the flag lets a later close attempt run the full set of checks again.
                If e.Cancel Then
                    _Closing = False
                    Exit Sub
                End If
            End If
        End If

        ' Only a user close shows the quit/reconnect dialog. Other reasons, such as Windows
        ' shutdown or Application.Exit, fall through with e.Cancel as the earlier steps left it,
        ' so the form closes.
        Select Case e.CloseReason
            Case CloseReason.UserClosing
                Using closeDialog As New DialogClose()
                    ' The quit button's text is a format string whose {0} becomes the product name
                    ' for the Solo flavour and a fixed name for every other flavour.
                    Dim appName As String
                    If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour Then
                        appName = Application.ProductName
                    Else
                        appName = "XScreen"
                    End If
                    closeDialog.ButtonQuit.Text = String.Format(closeDialog.ButtonQuit.Text, appName)
                    ' In the XScreen flavour the info text appears only on a non-buddy instance
                    ' whose server provider has at least one buddy. Otherwise the label collapses
                    ' and everything below it moves up. For example, a 40-pixel label shrinks the
                    ' dialog by 35 pixels (the +5 keeps a margin) and raises each button by 40.
                    If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                        If Not Globals.IsBuddy AndAlso CType(_CallProvider, CallProviderServer).Buddies.Count > 0 Then
                            closeDialog.LabelCloseInfo.Text = My.Resources.CloseConfirm2.Replace(My.Resources.CloseConfirm3, String.Empty).Trim
                        Else
                            closeDialog.LabelCloseInfo.Text = String.Empty
                            closeDialog.Height = closeDialog.Height - closeDialog.LabelCloseInfo.Height + 5
                            closeDialog.ButtonQuit.Top = closeDialog.ButtonQuit.Top - closeDialog.LabelCloseInfo.Height
                            closeDialog.ButtonReconnect.Top = closeDialog.ButtonReconnect.Top - closeDialog.LabelCloseInfo.Height
                            closeDialog.LabelCloseInfo.Height = 0
                        End If
                    Else
                        closeDialog.LabelCloseInfo.Text = My.Resources.CloseConfirm.Replace(My.Resources.CloseConfirm3, String.Empty).Trim
                    End If

                    ' Retry means reconnect. The close is cancelled and RestartApplication is
                    ' queued with BeginInvoke, so Application.Exit runs after this handler has
                    ' returned rather than inside it.
                    Select Case closeDialog.ShowDialog(Me)
                        Case DialogResult.Retry
                            _DockableBar.Hide()
                            e.Cancel = True
                            Me.BeginInvoke(New MethodInvoker(AddressOf RestartApplication))
                        Case DialogResult.OK
                            _DockableBar.Hide()
                            ' OK hides the form and lets the close go on.
                            Me.Hide()
                            Log.General.WriteLine("Hidden")
                        ' Any other result, such as dismissing the dialog, cancels the close.
                        Case Else
                            e.Cancel = True
                    End Select
                End Using
        End Select

        ' _Closing stays True only when the close goes ahead, so a cancelled close can be retried
        ' with the full prompt.
        _Closing = Not e.Cancel
    End Sub

    ''' <summary>
    ''' The restart flag must be set before Application.Exit, because the FormClosing handler reads
    ''' it to skip its prompts. Any exception from the exit is ignored.
    ''' </summary>
    Private Sub RestartApplication()
        Try
            Globals.SignalRestart = True
            Application.Exit()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs once the close is final. The Disconnected handler is detached first, so
    ''' _Client_Disconnected does not run for a disconnect during the teardown below.
    ''' </summary>
    Private Sub FormMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If _Client IsNot Nothing Then
                RemoveHandler _Client.Disconnected, AddressOf _Client_Disconnected
            End If

            For Each remoteInterface As RemoteInterface In _RemoteInterfaces
                remoteInterface.Dispose()
            Next

            ' In the Solo flavour, when a lines dock exists, calls are ended before shutdown:
            ' through the hosted server's provider when this instance hosts one, otherwise on the
            ' local devices.
            If _LinesDock IsNot Nothing AndAlso Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour Then
                If _Server IsNot Nothing Then
                    _Server.CallProvider.DropAllCalls()
                Else
                    CloseCallsOnLocalDevices()
                End If
            End If

            ' A client provider disconnects from its remote server; any other provider is taken as
            ' server-side, and the hosted server's channel is closed. In both cases the provider
            ' is disposed afterwards.
            If _CallProvider IsNot Nothing Then
                If TypeOf _CallProvider Is CallProviderClient Then
                    CType(_CallProvider, CallProviderClient).Disconnect()
                Else
                    _Server.CloseChannel()
                End If
                _CallProvider.Dispose()
            End If


            ' Lines are removed from the lines dock before it is closed.
            If _LinesDock IsNot Nothing Then
                _LinesDock.RemoveLines()
                _LinesDock.Close()
            End If
            ' The hosted server's own provider is closed only after the local provider has been
            ' disposed and the lines dock is gone.
            If _Server IsNot Nothing Then
                _Server.CallProvider.Close()
            End If

            If _DevicesDock IsNot Nothing Then _DevicesDock.Close()
            If _ChatDock IsNot Nothing Then _ChatDock.Close()
            If _CallDetailsDock IsNot Nothing Then _CallDetailsDock.Close()
            If _CallLogDock IsNot Nothing Then _CallLogDock.Close()
            If _ClockDock IsNot Nothing Then _ClockDock.Close()
            If _ImageDock IsNot Nothing Then _ImageDock.Close()
            If _WebDock IsNot Nothing Then _WebDock.Close()

            ' Audio disposal has its own Try. A failure there is logged, and the dock panel, bar,
            ' editor menu and audio purge steps still run.
            Try
                If Globals.AudioControl IsNot Nothing Then
                    Globals.AudioControl.Dispose()
                End If
            Catch ex As Exception
                Log.General.WriteError(ex.ToString)
            End Try


            DockPanelMain.Dispose()
            If _DockableBar IsNot Nothing Then _DockableBar.Close()
            ' Editor drop-down items are removed from the front, one at a time, until none remain.
            While ToolStripButtonEditor.DropDownItems.Count > 0
                ToolStripButtonEditor.DropDownItems.RemoveAt(0)
            End While

            ' Purging stored audio recordings is the last teardown step.
            PurgeAudio()
        Catch ex As Exception
            ' An exception anywhere above skips the remaining teardown steps; it is only logged,
            ' because the form is closing anyway.
            Log.General.WriteError("Closing - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no call provider was ever created.
    ''' </summary>
    Private Sub PurgeAudio()
        If _CallProvider IsNot Nothing Then
            _CallProvider.PurgeAudioRecordings()
        End If
    End Sub

    ''' <summary>
    ''' Loops until the license is settled. A license file is loaded while attempts is at most 1. On
    ''' a hardware mismatch, the mismatched id goes into lastHardware and attempts grows. Once the
    ''' file is missing or attempts passes 1, a license dialog is shown. Worked example for Solo
    ''' with no file: dialog OK sets attempts to 1, the load mismatches and sets it to 2, the dialog
    ''' appears again, and OK now fails with an error. When a file exists, it is loaded up to two
    ''' times before any dialog appears.
    ''' </summary>
    Private Function CheckLicense() As Boolean
        Dim attempts As Integer
        Dim lastHardware As String = String.Empty
        Dim licId As ILicenseId = GetLicenseId()
        Do
            If File.Exists(LicenseFile) AndAlso attempts <= 1 Then
                Try
                    ' Success also needs a call provider MAC address on the license id; a load
                    ' that returns False ends the check at once.
                    If Licensing.LoadLicense(AddressOf licId.CheckUniqueId, GetLicenseId().GetApplicationType()) Then
                        Return Not String.IsNullOrEmpty(licId.CallProviderMacAddress)
                    Else
                        Return False
                    End If
                Catch ex As ApplicationException
                    ' A cancelled login exits the application. Any other ApplicationException is
                    ' logged, shown to the user and fails the check without a retry.
                    If ex.Message = "Login cancelled" Then
                        ApplicationExit()
                    End If
                    lastHardware = ""
                    attempts += 1
                    SplashScreen.HideSplash()
                    Log.General.WriteWarning(ex.Message)
                    BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Catch ex As LicensingProviderNotMatchException
                    ' Both licensing exceptions keep the failing unique id for the next dialog and
                    ' loop. The general LicensingException also shows its message on the splash
                    ' screen.
                    lastHardware = ex.UniqueId
                    attempts += 1
                    Log.General.WriteWarning(ex.Message)
                    SplashScreen.BringToFront()
                Catch ex As LicensingException
                    lastHardware = ex.UniqueId
                    attempts += 1
                    Log.General.WriteWarning(ex.Message)
                    SplashScreen.BringToFront()
                    SplashScreen.SetProgress(ex.Message)

                End Try
            ElseIf Not (ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour) Then
                ' Non-XScreen flavours use the download dialog, with the last mismatched hardware
                ' id. On OK with attempts 0, attempts moves to 1, so the next pass loads the
                ' downloaded file once. On OK after more than one attempt, the check fails. Cancel
                ' fails the check.
                Dim dialog = New DialogLicenseMediaSuite(lastHardware, AddressOf licId.GetUniqueId, licId.GetApplicationType())
                dialog.AutoDownload = True
                Dim result = dialog.ShowDialog(Me)
                If result = Windows.Forms.DialogResult.OK Then
                    If attempts = 0 Then
                        attempts += 1
                    ElseIf attempts > 1 Then
                        Log.General.WriteError("License has been re-downloaded but is still invalid, Solo cannot continue")
                        BBMessageBox.Show(Globals.SplashScreen, "The license does not match this PCs hardware." & ControlChars.NewLine & _
                            "Solo cannot continue.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                ' The XScreen dialog can ask to exit before it is shown. On OK, attempts resets to
                ' 0, so the new file gets up to two loads again.
                Dim dialog = New DialogLicenseXScreen(lastHardware, licId, licId.GetApplicationType())
                If dialog.ExitApp Then
                    Return False
                End If
                Dim result = dialog.ShowDialog(Me)
                If result = Windows.Forms.DialogResult.OK Then
                    attempts = 0
                Else
                    Return False
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Overridable; in this form it only runs the general settings check, with splash progress and
    ''' a log line.
    ''' </summary>
    Protected Overridable Function CheckServerSettings() As Boolean
        SplashScreen.SetProgress(My.Resources.SplashCheckingGeneral)
        Log.General.WriteLine("Checking general settings")
        If Not CheckGeneralSettings() Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same steps as CheckServerSettings, kept separate so each can be overridden on its own.
    ''' </summary>
    Protected Overridable Function CheckBuddySettings() As Boolean
        SplashScreen.SetProgress(My.Resources.SplashCheckingGeneral)
        Log.General.WriteLine("Checking general settings")
        If Not CheckGeneralSettings() Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' An empty country code is treated as first run. The location dialog is shown, then a restart
    ''' is signalled and the application exits whatever the dialog returned. False tells the caller
    ''' to stop. The splash is hidden first in every flavour except XScreen.
    ''' </summary>
    Private Function CheckGeneralSettings() As Boolean
        If String.IsNullOrEmpty(Locations.CountryCode) Then
            If Not (Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour) Then
                SplashScreen.HideSplash()
            End If
            Dim NewDialog As DialogFirstTimeLocationSettings = New DialogFirstTimeLocationSettings()
            NewDialog.ShowDialog(Me)
            Globals.SignalRestart = True
            ApplicationExit()
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Takes the VirtualDevice behind the VisualDevice that raised the bar event. Any error is
    ''' logged and also shown to the user.
    ''' </summary>
    Protected Sub Device_Clicked(ByVal sender As Object, ByVal e As PhonecallMouseEventArgs) Handles _DockableBar.DeviceClicked
        Try
            Dim vd As VisualDevice = CType(sender, VisualDevice)
            ProcessDeviceClick(vd.VirtualDevice, e)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
            BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Only the left button acts. In drop or lock mode, the clicked call is handled, or every
    ''' session on the device when the click was not on a call. Otherwise a plain click selects the
    ''' device, and Ctrl alone (an exact match, so Ctrl+Shift does nothing) drops as drop mode does.
    ''' Every click, right clicks included, ends with ClearButtonToggles(Nothing), which turns both
    ''' modes off and restores the cursors.
    ''' </summary>
    Private Sub ProcessDeviceClick(ByVal device As VirtualDevice, ByVal e As PhonecallMouseEventArgs)
        Select Case e.Button
            Case MouseButtons.Left
                If ToolStripButtonDropCall.Checked Then
                    If e.Phonecall IsNot Nothing Then
                        _CallProvider.DropCallAsync(e.Phonecall.PhonecallSessionGuid)
                    Else
                        For Each phonecallsession As PhonecallSession In device.PhonecallSessions.Values
                            _CallProvider.DropCallAsync(phonecallsession.PhonecallSessionGuid)
                        Next
                    End If
                    ToolStripButtonDropCall.Checked = Not ToolStripButtonDropCall.Checked
                    _DockableBar.ToolStripButtonDropCall.Checked = Not _DockableBar.ToolStripButtonDropCall.Checked
                ElseIf ToolStripButtonLockCall.Checked Then
                    If e.Phonecall IsNot Nothing Then
                        _CallProvider.LockCallAsync(e.Phonecall.PhonecallSessionGuid)
                    Else
                        For Each phonecallsession As PhonecallSession In device.PhonecallSessions.Values
                            _CallProvider.LockCallAsync(phonecallsession.PhonecallSessionGuid)
                        Next
                    End If
                    ToolStripButtonLockCall.Checked = Not ToolStripButtonLockCall.Checked
                    _DockableBar.ToolStripButtonLockCall.Checked = Not _DockableBar.ToolStripButtonLockCall.Checked
                Else
                    Select Case Control.ModifierKeys
                        Case Keys.None
                            _DevicesDock.SelectedVirtualDevice = device
                        Case Keys.Control
                            If e.Phonecall IsNot Nothing Then
                                _CallProvider.DropCallAsync(e.Phonecall.PhonecallSessionGuid)
                            Else
                                For Each phonecallsession As PhonecallSession In device.PhonecallSessions.Values
                                    _CallProvider.DropCallAsync(phonecallsession.PhonecallSessionGuid)
                                Next
                            End If
                        Case Keys.Alt

                    End Select
                End If
        End Select
        ClearButtonToggles(Nothing)
    End Sub

    ''' <summary>
    ''' Dials from the selected device; with no selection nothing happens.
    ''' </summary>
    Private Sub ToolStripButtonMakeCall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonMakeCall.Click
        If _DevicesDock.SelectedDevice IsNot Nothing Then
            Dial(_DevicesDock.SelectedDevice)
        End If
    End Sub

    ''' <summary>
    ''' Unchecks every mode button except checkedControl, on both the main toolbar and the dockable
    ''' bar, so at most one mode stays active. Nothing clears both modes and restores the default
    ''' cursors. Passing a button keeps its mode and leaves the cursor to the caller.
    ''' </summary>
    Private Sub ClearButtonToggles(ByVal checkedControl As Object)
        If Not checkedControl Is ToolStripButtonDropCall Then
            ToolStripButtonDropCall.Checked = False
            _DockableBar.ToolStripButtonDropCall.Checked = False
        End If
        If Not checkedControl Is ToolStripButtonLockCall Then
            ToolStripButtonLockCall.Checked = False
            _DockableBar.ToolStripButtonLockCall.Checked = False
        End If

        If checkedControl Is Nothing Then
            Cursor = Cursors.Default
            _DockableBar.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Answers the next call only on a selected, controllable device. Errors are logged but not
    ''' shown.
    ''' </summary>
    Private Sub ToolStripButtonAnswer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonAnswer.Click
        Try
            If _DevicesDock.SelectedDevice IsNot Nothing AndAlso _DevicesDock.SelectedDevice.IsControllable Then
                _DevicesDock.SelectedDevice.VirtualDevice.AnswerNextAsync()
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' When drop mode turns on, the hang-up cursor goes on the form and on the bar. In every case
    ''' the bar's drop button is then brought in line with the main button.
    ''' </summary>
    Private Sub ToolStripButtonDropCall_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonDropCall.CheckStateChanged
        If ToolStripButtonDropCall.Checked Then
            _DockableBar.ToolStripButtonDropCall.Checked = False
            Cursor = HangUpCursor
            _DockableBar.Cursor = HangUpCursor
        End If
        If ToolStripButtonDropCall.Checked <> _DockableBar.ToolStripButtonDropCall.Checked Then
            _DockableBar.ToolStripButtonDropCall.Checked = ToolStripButtonDropCall.Checked
        End If
    End Sub

    ''' <summary>
    ''' Lock counterpart of the drop handler, using the lock cursor.
    ''' </summary>
    Private Sub ToolStripButtonLockCall_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonLockCall.CheckStateChanged
        If ToolStripButtonLockCall.Checked Then
            _DockableBar.ToolStripButtonLockCall.Checked = False
            Cursor = LockCursor
            _DockableBar.Cursor = LockCursor
        End If
        If ToolStripButtonLockCall.Checked <> _DockableBar.ToolStripButtonLockCall.Checked Then
            _DockableBar.ToolStripButtonLockCall.Checked = ToolStripButtonLockCall.Checked
        End If
    End Sub

    ''' <summary>
    ''' A checked drop button cancels lock mode only. An unchecked one clears both modes and
    ''' restores the default cursors.
    ''' </summary>
    Private Sub ToolStripButtonDropCall_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ToolStripButtonDropCall.MouseUp
        If ToolStripButtonDropCall.Checked Then
            ClearButtonToggles(ToolStripButtonDropCall)
            ' Cursor.Current changes the cursor on screen straight away; the form's own Cursor
            ' property is set in the CheckStateChanged handler.
            Cursor.Current = HangUpCursor
            _DockableBar.Cursor = HangUpCursor
        Else
            ClearButtonToggles(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Lock counterpart of the drop button's MouseUp handler.
    ''' </summary>
    Private Sub ToolStripButtonLockCall_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ToolStripButtonLockCall.MouseUp
        If ToolStripButtonLockCall.Checked Then
            ClearButtonToggles(ToolStripButtonLockCall)
            Cursor.Current = LockCursor
            _DockableBar.Cursor = LockCursor
        Else
            ClearButtonToggles(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Goes through Line_Drop, so the drop happens only when the line's active device is
    ''' controllable.
    ''' </summary>
    Private Sub ToolStripButtonDropCall_DropCall(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs) Handles ToolStripButtonDropCall.DropCall
        Line_Drop(sender, e)
    End Sub

    ''' <summary>
    ''' Goes through Line_Lock, which applies the same controllability check before locking.
    ''' </summary>
    Private Sub ToolStripButtonLockCall_LockCall(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs) Handles ToolStripButtonLockCall.LockCall
        Line_Lock(sender, e)
    End Sub

    ''' <summary>
    ''' Finds the line holding the session, then the device active on that line. Returns False when
    ''' the provider has no such device or its visual device is not controllable.
    ''' </summary>
    Private Function IsDeviceControllable(ByVal phonecallsessionguid As Guid) As Boolean
        Dim line As VirtualLine = _CallProvider.FindLine(phonecallsessionguid)

        Dim device As VirtualDevice = _CallProvider.Devices(line.ActiveDevice)
        If device Is Nothing OrElse Not device.VisualDevice.IsControllable Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Unwraps the VirtualLine behind the clicked VisualLine; failures are only logged.
    ''' </summary>
    Private Sub Line_Clicked(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _DockableBar.LineClicked
        Try
            VirtualLine_Clicked(CType(sender, VisualLine).VirtualLine, e)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Dials the number carried in the event on the sender's virtual line; failures are only
    ''' logged.
    ''' </summary>
    Private Sub Line_Dial(ByVal sender As Object, ByVal e As DialEventArgs)
        Try
            Dial(CType(sender, VisualLine).VirtualLine, e.Number)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try

    End Sub

    Private Sub Line_Drop(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs)
        If Not IsDeviceControllable(e.SessionGuid) Then
            Exit Sub
        End If
        _CallProvider.DropCallAsync(e.SessionGuid)
    End Sub

    Private Sub Line_Lock(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs)
        If Not IsDeviceControllable(e.SessionGuid) Then
            Exit Sub
        End If
        _CallProvider.LockCallAsync(e.SessionGuid)
    End Sub

    ''' <summary>
    ''' Brings the details dock to the call on the line that became active.
    ''' </summary>
    Private Sub Line_Active(ByVal sender As Object, ByVal e As EventArgs)
        Dim line As VisualLine = CType(sender, VisualLine)

        ' _nextClicked forces the details to show once, whatever the line state, and is consumed
        ' here. A refresh of the call already shown leaves the field being typed in as it is.
        If (line.VirtualLine.HasControlableSession AndAlso line.RecentlyClicked()) OrElse _nextClicked Then
            If line.VirtualLine.PhonecallSession.Phonecall IsNot _CallDetailsDock.CurrentCall Then _CallDetailsDock.SetCall(line.VirtualLine.PhonecallSession.Phonecall, line.VirtualLine.PhonecallSession, True, True, True)
            _nextClicked = False
        End If
    End Sub

    ''' <summary>
    ''' Clicks on unavailable lines are logged with their provider status and ignored. In drop or
    ''' lock mode the method returns right after acting, which skips the final ClearButtonToggles.
    ''' The mode is switched off only when the action was taken, so a click on a line that cannot be
    ''' controlled leaves the mode on.
    ''' </summary>
    Private Sub VirtualLine_Clicked(ByVal line As VirtualLine, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If Not line.Available Then
                Log.General.WriteLine("Line click ignored for '{0}' - provider status '{1}'", line.ToString, line.ProviderStatus)
                Exit Sub
            End If
            Select Case e.Button
                Case MouseButtons.Left
                    If ToolStripButtonDropCall.Checked Then
                        If line.HasControlableSession Then
                            ' An empty ActiveDevice means no device holds the line, so the drop is
                            ' allowed without a controllability check.
                            If (line.ActiveDevice = Guid.Empty OrElse _CallProvider.Devices(line.ActiveDevice).VisualDevice.IsControllable) OrElse _
                                line.ActiveDevice = Guid.Empty Then
                                _CallProvider.DropCallAsync(line.PhonecallSession.PhonecallSessionGuid)
                                ToolStripButtonDropCall.Checked = Not ToolStripButtonDropCall.Checked
                                _DockableBar.ToolStripButtonDropCall.Checked = ToolStripButtonDropCall.Checked
                            End If
                        End If
                        Exit Sub
                    ElseIf ToolStripButtonLockCall.Checked Then
                        If line.HasControlableSession AndAlso _CallProvider.Devices(line.ActiveDevice).VisualDevice.IsControllable Then
                            _CallProvider.LockCall(line.PhonecallSession.PhonecallSessionGuid)
                            ToolStripButtonLockCall.Checked = Not ToolStripButtonLockCall.Checked
                            _DockableBar.ToolStripButtonLockCall.Checked = ToolStripButtonLockCall.Checked
                        End If
                        Exit Sub
                    End If

                    If line.HasControlableSession Then
                        Select Case Control.ModifierKeys
                            Case Keys.None
                                ' A plain click acts on the line state. A received, unestablished
                                ' ringing call is answered on the selected device. An active line
                                ' is put on hold. A held or screened-held line is unheld on the
                                ' selected device. Answer and unhold first have the provider make
                                ' the selected device available. Both then open the call in the
                                ' details dock, passing whether that dock is visible.
                                Select Case line.State
                                    Case VirtualLine.LineState.ringing
                                        If Not line.PhonecallSession.Established AndAlso line.PhonecallSession.Received Then
                                            If _CallProvider.EnsureDeviceAvailable(_DevicesDock.SelectedDevice.VirtualDevice) Then
                                                If _DevicesDock.SelectedDevice.IsControllable Then
                                                    _DevicesDock.SelectedDevice.VirtualDevice.AnswerAsync(line)
                                                    _CallDetailsDock.EditCall(line.PhonecallSession.Phonecall, line.PhonecallSession, Not _CallDetailsDock.IsHidden)
                                                End If
                                            End If
                                        End If
                                    Case VirtualLine.LineState.active
                                        If _CallProvider.Devices(line.ActiveDevice).VisualDevice.IsControllable Then
                                            _CallProvider.HoldLineAsync(line.Guid)
                                        End If
                                    Case VirtualLine.LineState.held, VirtualLine.LineState.held_screened
                                        If _CallProvider.EnsureDeviceAvailable(_DevicesDock.SelectedDevice.VirtualDevice) Then
                                            If _DevicesDock.SelectedDevice.IsControllable Then
                                                _DevicesDock.SelectedDevice.VirtualDevice.UnholdAsync(line)
                                                _CallDetailsDock.EditCall(line.PhonecallSession.Phonecall, line.PhonecallSession, Not _CallDetailsDock.IsHidden)
                                            End If
                                        End If
                                End Select
                            ' Ctrl alone drops the line's call when its active device is
                            ' controllable.
                            Case Keys.Control
                                If _CallProvider.Devices(line.ActiveDevice).VisualDevice.IsControllable Then
                                    _CallProvider.DropCallAsync(line.PhonecallSession.PhonecallSessionGuid)
                                End If
                        End Select
                    ElseIf Not line.HasSession Then
                        If _DevicesDock.SelectedDevice IsNot Nothing AndAlso _DevicesDock.SelectedDevice.Available AndAlso _DevicesDock.SelectedDevice.IsControllable Then
                            Dial(_DevicesDock.SelectedDevice.VirtualDevice, line)
                        End If
                    End If
                Case MouseButtons.Right
            End Select
            ClearButtonToggles(Nothing)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Dials the selected call log entry's number from the selected device with the default codec;
    ''' both selections are required.
    ''' </summary>
    Private Sub _PhonebookDock_DialSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CallLogDock.DialSelected
        If _CallLogDock.SelectedEntry IsNot Nothing AndAlso _DevicesDock.SelectedDevice IsNot Nothing Then
            _DevicesDock.SelectedDevice.VirtualDevice.Dial(_CallLogDock.SelectedEntry.Phonecall.Number, _
                Globals.AudioControl.DefaultCodec)
        End If

    End Sub

    ''' <summary>
    ''' Opens the selected entry's call for editing without a live session.
    ''' </summary>
    Private Sub _PhonebookDock_EditSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CallLogDock.EditSelected
        _CallDetailsDock.EditCall(_CallLogDock.SelectedEntry.Phonecall, Nothing, True)
    End Sub

    ''' <summary>
    ''' Writes the dock layout into memory, reloads it as XML and inserts a comment after the first
    ''' node. The comment is PositionFlag followed by the X of the form's screen working area. For
    ''' example, a form on a monitor whose working area starts at X = 1920 stores PositionFlag then
    ''' 1920. The file is named after the typed layout with the .soloLayout extension.
    ''' </summary>
    Private Sub SaveLayoutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveLayoutToolStripMenuItem.Click
        Dim dialogSaveLayout As New DialogSaveLayout
        dialogSaveLayout.TextBoxLayoutname.Text = _CurrentLayout
        If dialogSaveLayout.ShowDialog(Me) = DialogResult.OK Then
            Dim layoutFileName = Path.Combine(Log.CommonApplicationData, dialogSaveLayout.TextBoxLayoutname.Text & ".soloLayout")
            Dim output As New MemoryStream
            DockPanelMain.SaveAsXml(output, System.Text.Encoding.Default)

            ' The bytes are copied into a fresh stream, so the document reads from position 0; the
            ' first stream is left at its end after saving.
            Dim result As New MemoryStream(output.ToArray)
            Dim xmlDocumentToSave As New Xml.XmlDocument
            xmlDocumentToSave.Load(result)
            Dim screen As Screen = Screen.FromControl(Me)
            Log.General.WriteLine("Layout saved including screen set to " & screen.DeviceName)
            Dim commentElement As XmlComment = xmlDocumentToSave.CreateComment(String.Format(My.Resources.PositionFlag & "{0}", screen.WorkingArea.X))
            xmlDocumentToSave.InsertAfter(commentElement, xmlDocumentToSave.ChildNodes(0))
            xmlDocumentToSave.Save(layoutFileName)

            If dialogSaveLayout.CheckBoxDefaultLayout.Checked Then
                ' The full file path is stored as the default layout in the settings INI file.
                SaveIniSetting(Globals.SettingsInifile, "layout", "defaultLayout", layoutFileName)
            End If
        End If
        ' The dialog is disposed on every path, whether OK or not.
        dialogSaveLayout.Dispose()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim aboutWindow As New AboutBox
        aboutWindow.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each view menu item passes its dock to Undock.
    ''' </summary>
    Private Sub CallDetailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CallDetailsToolStripMenuItem.Click
        Undock(_CallDetailsDock)
    End Sub

    Private Sub PhonebookToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PhonebookToolStripMenuItem.Click
        Undock(_CallLogDock)
    End Sub

    Private Sub ChatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChatToolStripMenuItem.Click
        Undock(_ChatDock)
    End Sub

    Private Sub DevicesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DevicesToolStripMenuItem.Click
        Undock(_DevicesDock)
    End Sub

    Private Sub LinesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinesToolStripMenuItem.Click
        Undock(_LinesDock)
    End Sub

    ''' <summary>
    ''' The default layout is passed by its name. Any other item maps to the same .soloLayout path
    ''' that the save handler writes.
    ''' </summary>
    Private Sub LoadLayoutToolStripMenuItem_SubItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim menuItem As ToolStripItem = CType(sender, ToolStripItem)
        If menuItem.Text = Globals.DEFAULTLAYOUTNAME Then
            LoadDockForms(Globals.DEFAULTLAYOUTNAME, 0)
        Else
            LoadDockForms(Path.Combine(Log.CommonApplicationData, menuItem.Text & ".soloLayout"), 0)
        End If
    End Sub


    ''' <summary>
    ''' Starting a process on a folder path opens it in the shell's file browser; failures are only
    ''' logged.
    ''' </summary>
    Private Sub OpenConfiglogFilesFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenConfiglogFilesFolderToolStripMenuItem.Click
        Try
            Dim openFolder As New Process()
            openFolder.StartInfo.FileName = Log.CommonApplicationData
            openFolder.Start()
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub
End Class
