' Handles the main form's telephony actions: dialing from a dialog, the directory or call details,
' opening or closing call acceptance, function-key shortcuts, and the recent-recordings menu on
' the editor button. It also resolves the local IP address, runs a once-a-day purge, shows the
' audio diagnostics, and shows or hides the dock windows. Handlers that may be raised off the UI
' thread (dial results, added lines, music-on-hold anomalies) pass their work to the UI thread
' with BeginInvoke. The recordings code shares the editor button's drop-down items and the
' _RecordingsDownloaded dictionary, both keyed by the recording's .pcm path: OnRecordingAvailable
' adds entries, Edit_Call reads them, and _Client_RecordingNotAvailable or trimming removes them.
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D

Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports VelroTo.Net

Imports VelroTo.VX
Imports VelroTo.Sql
Imports VelroTo.XScreen

Imports PhoneBOX.Audio
Imports PhoneBOX.Audio.MediaSuite

Imports WeifenLuo.WinFormsUI.Docking

Imports System.Runtime.InteropServices
Imports System.Media


Partial Public MustInherit Class FormMain
	Inherits Form

	''' <summary>
	''' Opens the dial dialog only when the device still has room for another session; if it has no
	''' room, nothing happens and the user gets no message. The number and codec chosen in the
	''' dialog go to the given line.
	''' </summary>
	Private Sub Dial(ByVal device As VirtualDevice, ByVal line As VirtualLine)
		Try
			If Not device.HasMaxSessions Then
				Using dialog As New DialogDial(device.Handset)
					If dialog.ShowDialog = DialogResult.OK Then
						device.Dial(line, dialog.TextBoxNumber.Text, dialog.Codec)
					End If
				End Using
			End If
		Catch ex As VelroTo.SIP.ResponseException
			' A SIP Not_Found response gets its own warning text. Any other SIP response is logged
			' as a warning and shown with the generic dial-failed text, and non-SIP exceptions are
			' logged as errors with the full stack trace.
			Select Case ex.Response.StatusCode
				Case VelroTo.SIP.SIPResponse.ResponseStatusCodes.Not_Found
					BBMessageBox.Show(Me, String.Format(My.Resources.DialNotFound, ex.Message), _
					  Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Case Else
					Log.General.WriteWarning("Dial response - {0}", ex.Message)
					BBMessageBox.Show(Me, String.Format(My.Resources.DialFailed, ex.Message), _
					  Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
			End Select
		Catch ex As Exception
			Log.General.WriteError("Dial - {0}", ex.ToString)
			BBMessageBox.Show(Me, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
		End Try
	End Sub

	Private Sub OpenAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenAllToolStripMenuItem.Click
		Try
			' "ALL" targets every line at once; True opens them all to incoming calls, and the
			' close handler below sends False.
			_CallProvider.SetAcceptCalls(New AcceptCallsChangedEventArgs("ALL", True))
		Catch ex As Net.Sockets.SocketException
			' Socket failures while reaching the provider are logged only as warnings, so the user
			' sees no error for them.
			Log.General.WriteWarning("{0} - {1}", "ProviderOpenAll", ex.Message)
		Catch ex As Exception
			Log.General.WriteError(ex.ToString)
		End Try
	End Sub

	Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
		Try
			_CallProvider.SetAcceptCalls(New AcceptCallsChangedEventArgs("ALL", False))
		Catch ex As Net.Sockets.SocketException
			Log.General.WriteWarning("{0} - {1}", "ProviderCloseAll", ex.Message)
		Catch ex As Exception
			Log.General.WriteError(ex.ToString)
		End Try
	End Sub

	Private Sub DirectoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DirectoryToolStripMenuItem.Click
		Undock(_DirectoryDock)
	End Sub

	''' <summary>
	''' Dials the directory entry at once with the default codec and no dialog. It needs both a
	''' selected entry and a selected device, and does nothing silently when either is missing.
	''' </summary>
	Private Sub _DirectoryDock_DialSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _DirectoryDock.DialSelected
		If _DirectoryDock.SelectedEntry IsNot Nothing AndAlso _DevicesDock.SelectedDevice IsNot Nothing Then
			_DevicesDock.SelectedDevice.VirtualDevice.Dial(_DirectoryDock.SelectedEntry.Number, Globals.AudioControl.DefaultCodec)
		End If
	End Sub

	Private Sub _CallDetailsDock_CopyToDirectory(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CallDetailsDock.CopyToDirectory
		' An entry is created only when the current call has a number; the name and location may
		' be empty.
		If _CallDetailsDock.CurrentCall IsNot Nothing AndAlso Not String.IsNullOrEmpty(_CallDetailsDock.CurrentCall.Number) Then
			_DirectoryDock.CreateEntry(_CallDetailsDock.CurrentCall.Name, _CallDetailsDock.CurrentCall.Location, _CallDetailsDock.CurrentCall.Number)
		End If
	End Sub

	Private Sub _CallDetailsDock_Dial(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CallDetailsDock.Dial
		' The same checks as the directory dial, plus a non-empty caller number, because the
		' number is what gets dialed.
		If _CallDetailsDock.CurrentCall IsNot Nothing AndAlso Not String.IsNullOrEmpty(_CallDetailsDock.CurrentCall.Number) AndAlso _DevicesDock.SelectedDevice IsNot Nothing Then
			_DevicesDock.SelectedDevice.VirtualDevice.Dial(_CallDetailsDock.CurrentCall.Number, Globals.AudioControl.DefaultCodec)
		End If
	End Sub

	''' <summary>
	''' On success the number is handed to DialogDial.DialSuccess from the calling thread. On
	''' failure the response text is marshalled to the UI thread, because a message box needs the
	''' form's thread.
	''' </summary>
	Public Sub OnDialResult(ByVal e As DialResultEventArgs)
		If e.Success Then
			DialogDial.DialSuccess(e.Number)
		Else
			BeginInvoke(New DialFailedDelegate(AddressOf DialFailed), e.Response)
		End If
	End Sub
	Private Sub DialFailed(ByVal message As String)
		' An empty or null response shows nothing, so a failed dial with no text stays silent.
		If Not String.IsNullOrEmpty(message) Then
			BBMessageBox.Show(Me, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
		End If
	End Sub

	Private Sub ToolStripMain_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ToolStripMain.DragOver
		' Refuses every drop onto the main toolbar; DragDropEffects.None shows the no-drop cursor.
		e.Effect = DragDropEffects.None
	End Sub

	Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
		' &H100 and &H104 are WM_KEYDOWN and WM_SYSKEYDOWN, so only key-down messages (including
		' Alt-modified ones) are looked at. Key-up and character messages go straight to the base
		' class.
		If msg.Msg = &H100 OrElse msg.Msg = &H104 Then
			Dim ctrl As Boolean = (keyData And Keys.Control) <> 0
			Dim alt As Boolean = (keyData And Keys.Alt) <> 0
			Dim shift As Boolean = (keyData And Keys.Shift) <> 0
			Dim code As Keys = (keyData And Keys.KeyCode)

			' Any key pressed with Ctrl, Alt or Shift lands in one of these empty branches and
			' falls through to the base handler. Only unmodified keys reach the function-key
			' shortcuts below.
			If ctrl AndAlso alt AndAlso shift Then
				'Allow
			ElseIf ctrl AndAlso alt Then
				'Allow
			ElseIf ctrl AndAlso shift Then
				'Allow
			ElseIf ctrl Then
				'Allow
			ElseIf alt AndAlso shift Then
				'Allow
			ElseIf alt Then
				'Allow
			ElseIf shift Then
				'Allow
			Else
				' No modifiers can be set at this point, so keyData equals the bare key code and
				' can be matched against Keys.F1 and the other function keys directly.
				Select Case keyData
					Case Keys.F1 'Answer
						_DevicesDock.SelectedVirtualDevice.AnswerNextAsync()
						Return True
					Case Keys.F2 'Dial
						Dial(_DevicesDock.SelectedDevice)
						Return True
					Case Keys.F3 'Dump
						ToolStripButtonDumpMode.Checked = Not (ToolStripButtonDumpMode.Checked)
						Return True
					' F5 to F8 only bring their dock forward and do not return True. The key then
					' also goes to MyBase.ProcessCmdKey, unlike F1 to F3, F9 and F10, which are
					' consumed.
					Case Keys.F5 'Details
						_CallDetailsDock.Activate()
						_CallDetailsDock.Focus()
					Case Keys.F6 'Log
						_CallLogDock.Activate()
						_CallLogDock.Focus()
					Case Keys.F7 'Chat
						_ChatDock.Activate()
						_ChatDock.Focus()
					Case Keys.F8 'Directory
						_DirectoryDock.Activate()
						_DirectoryDock.Focus()
					Case Keys.F9 'Drop
						' Drop acts only when the selected device has exactly one session, so it
						' is never unclear which call to end. With zero or several sessions the
						' key is swallowed and nothing happens.
						If _DevicesDock.SelectedDevice.VirtualDevice.PhonecallSessions.Count = 1 Then
							_DevicesDock.SelectedVirtualDevice.DropCallAsync(_DevicesDock.SelectedVirtualDevice.FirstSession.PhonecallSessionGuid)
						End If
						Return True
					Case Keys.F10 'Hold
						If _DevicesDock.SelectedDevice.VirtualDevice.PhonecallSessions.Count = 1 Then
							' Hold goes through the provider's line, not the session. The line is
							' looked up by the single session's GUID, and the key is swallowed
							' even when no line matches.
							Dim line As VirtualLine = _CallProvider.FindLine(_DevicesDock.SelectedVirtualDevice.FirstSession.PhonecallSessionGuid)
							If line IsNot Nothing Then
								_CallProvider.HoldLineAsync(line.GUID)
							End If
						End If
						Return True
				End Select
			End If
		End If

		Return MyBase.ProcessCmdKey(msg, keyData)
	End Function

	''' <summary>
	''' Returns an empty string when the file does not exist. Otherwise it reads the whole file into
	''' memory and returns its Base64 text.
	''' </summary>
	Public Function ConvertFileToBase64(ByVal fileName As String) As String
		Dim retVal As String = ""
		If My.Computer.FileSystem.FileExists(fileName) Then
			Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
				Dim br As New IO.BinaryReader(fs)
				Dim Bytes() As Byte
				' CInt throws an OverflowException for files larger than Integer.MaxValue bytes,
				' so only files under 2 GB can be converted.
				Bytes = br.ReadBytes(CInt(fs.Length))
				retVal = Convert.ToBase64String(Bytes)
				fs.Close()
			End Using
		End If
		Return retVal
	End Function

	Private Sub OnRecordingAvailable(ByVal e As RecordingAvailableEventArgs)
		Try
			' Only the first touched call is used. If it has no call record the loop ends with
			' nothing added, and after one item is added the Exit For at the end of the loop stops
			' it.
			For Each callGuid As Guid In e.TouchedCalls.Values
				Dim callTable As DataTable = Data.Call.GetCallRecord(callGuid)
				Dim record As DataRow = Nothing
				If callTable.Rows.Count > 0 Then record = callTable.Rows(0)
				If record Is Nothing Then
					Exit For
				End If

				Dim phonecallRecord As New PhonecallRecord(record)

				' The menu item's Tag and the _RecordingsDownloaded key are both this full .pcm
				' path built from the recording GUID. _Client_RecordingNotAvailable rebuilds the
				' same path to find the item.
				Dim fileName As String = IO.Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", e.RecordingGuid))

				' In the XScreen flavour a recording that is already listed is not added again.
				' This keeps the dictionary from getting the duplicate key that Add would reject.
				If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour AndAlso _RecordingsDownloaded.ContainsKey(fileName) Then
					Return
				End If

				' The caption shows the recording start time, the whole seconds since then, the
				' caller's name (or the number when there is no name) and the location. For
				' example, a call at 14:05:09 reported 12 seconds later from a caller with no name
				' shows "14:05:09 (12s) - number, location".
				Dim item As ToolStripItem = ToolStripButtonEditor.DropDownItems.Add(String.Format("{0:HH:mm:ss} ({1:0}s) - {2}, {3}", e.RecordingTime, Now.Subtract(e.RecordingTime).TotalSeconds, IIf(String.IsNullOrEmpty(phonecallRecord.Name), phonecallRecord.Number, phonecallRecord.Name), phonecallRecord.Location))
				item.Tag = fileName
				ToolStripButtonEditor.Enabled = True

				AddHandler item.Click, AddressOf Edit_Call
				' False marks the recording as not yet downloaded. Edit_Call checks this flag
				' before a buddy may open the file.
				_RecordingsDownloaded.Add(item.Tag.ToString, False)

				' A buddy in the XScreen flavour cannot click the new item until it is enabled
				' somewhere else.
				If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour And Globals.IsBuddy Then
					item.Enabled = False 'We don't have the recording yet
				End If

                   _CallLogDock.ShowEditIcon(e)   ' the live recording marks its calls' rows
                   _CallLogDock.EnableCallLogRecording(e.RecordingGuid)

                   ' Keeps at most five recordings listed. Index 0 is the oldest, because new
                   ' items are appended, so each trim deletes that item's .pcm file from disk,
                   ' removes the menu item and forgets its download flag. For example, a sixth
                   ' arrival removes the first item.
                   While ToolStripButtonEditor.DropDownItems.Count > 5
                       Dim recording As ToolStripItem = ToolStripButtonEditor.DropDownItems(0)
                       IO.File.Delete(CStr(recording.Tag))
                       ToolStripButtonEditor.DropDownItems.RemoveAt(0)
                       _RecordingsDownloaded.Remove(recording.Tag.ToString)
                   End While
                   Exit For
               Next
           Catch ex As Exception
               Log.General.WriteError(ex.ToString)
           End Try
       End Sub

       Protected Sub Edit_Call(ByVal sender As Object, ByVal e As EventArgs)
           Try
               Dim item As ToolStripItem = CType(sender, ToolStripItem)

               ' GetTempFileName creates an empty file, so it is deleted and the recording is
               ' copied over it. The editor then works on a copy, and the listed .pcm file, which
               ' trimming may delete later, stays untouched.
               Dim fileName As String = My.Computer.FileSystem.GetTempFileName
               IO.File.Delete(fileName)
               IO.File.Copy(CStr(item.Tag), fileName, True)

               Dim accessDevice As VirtualDevice
               ' XScreen uses device 0, and other flavours use the first device that can play
               ' audio. Only non-XScreen flavours also require that device to have an audio
               ' device.
               If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                   accessDevice = _DevicesDock.GetDevice(0)
               Else
                   accessDevice = _DevicesDock.GetFirstPlayableDevice()
               End If

               If accessDevice Is Nothing Then
                   Log.General.WriteError("Edit_Call - Virtual device 0 not found")
                   Return
               ElseIf accessDevice.VisualDevice.AudioDevice Is Nothing And Not Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                   Log.General.WriteError("Edit_Call - Audio device null")
                   Return
               Else
                   If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                       If Globals.IsBuddy Then
                           ' A buddy may open the recording only after its flag in
                           ' _RecordingsDownloaded is True; until then it gets the "still being
                           ' retrieved" message. Non-buddy XScreen and other flavours open the
                           ' file right away.
                           If _RecordingsDownloaded.Item(item.Tag.ToString) Then
                               WaveEdit.EditWav(fileName, True)
                           Else
                               BBMessageBox.Show("This call recording is still being retrieved from the master.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                           End If
                       Else
                           WaveEdit.EditWav(fileName, True)
                       End If
                   Else
                       Log.General.WriteLine("Editing wave from Edit_Call")
                       WaveEdit.EditWav(fileName, True)
                   End If

               End If
           Catch ex As Exception
               Log.General.WriteError(ex.ToString)
               BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
           End Try
       End Sub

       Private Sub ToolStripMenuItemSendLogs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemSendLogs.Click
           Try
               ' Offers to email the log folder using the two file masks given here (*.log marked
               ' exclusive, *.ini marked inclusive). The SMTP server comes from the settings INI,
               ' with a fallback host when none is set.
               Compression.Zip.ShowEmailDialog(Log.Instance.LogFileFolder, New Compression.DialogEmailLog.fileMask() {New Compression.DialogEmailLog.fileMask("*.log", Compression.DialogEmailLog.fileMaskSelectMode.exclusive), New Compression.DialogEmailLog.fileMask("*.ini", Compression.DialogEmailLog.fileMaskSelectMode.inclusive)}, VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "smtp", "server", "mail.example"))
           Catch ex As Exception
               Log.General.WriteError(ex.ToString)
               BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
           End Try
       End Sub

       Private Sub ToolStripButtonEditor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStripButtonEditor.MouseUp
       End Sub

       Private Sub DiagnToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiagnToolStripMenuItem.Click
           Try
               ' Providers and devices are torn down, and the audio control is disposed and
               ' created again, before the diagnostics window opens. This leaves diagnostics alone
               ' with the audio hardware.
               If BBMessageBox.Show(My.Resources.AudioCheckDevices, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                   _Server.CallProvider.ClearProviders()
                   _DevicesDock.RemoveDevices()

                   Globals.AudioControl.Dispose()
                   Globals.AudioControl = Globals.InitAudioControl(Me.Handle, IsBuddy, Devices)
                   Globals.AudioControl.ShowDiagnostics(Me, SettingsInifile, Devices, MOHs, AddressOf Globals.GetDeviceParameters, AddressOf Globals.GetMohParameters)

                   ' The application always restarts afterwards, after a successful diagnostics
                   ' run and after any exception, so the rebuilt audio setup is picked up on the
                   ' next start.
                   SignalRestart = True
                   ApplicationExit()
               End If
           Catch ex As Exception
               Log.General.WriteError(ex.ToString)
               SignalRestart = True
               ApplicationExit()
           End Try
       End Sub

       ''' <summary>
       ''' Resolves the local address in this order: an explicit "localip" setting, then a
       ''' remembered connection name looked up as IPv4, then the only adapter if there is just one.
       ''' Finding no adapters throws, and finding several asks the user. It returns False only when
       ''' the user cancels that choice.
       ''' </summary>
       Protected Overridable Function ConfigureLocalIp() As Boolean
           Dim localIP As String = IniFile.GetIniSetting(SettingsInifile, SettingsKey, "localip", "")
           If String.IsNullOrEmpty(localIP) Then
               Dim localConnection As String = IniFile.GetIniSetting(SettingsInifile, SettingsKey, "localConnection", "")
               Dim localAddress As Net.IPAddress = Nothing
               If Not String.IsNullOrEmpty(localConnection) Then
                   localAddress = VelroTo.Net.Helper.LookupLocalIp4(localConnection)
               End If
               If localAddress Is Nothing Then
                   Dim adapterInfo As Dictionary(Of String, Net.IPAddress) = VelroTo.Net.Helper.GetAvailableNetworkAdapters()
                   If adapterInfo.Count = 1 Then
                       For Each ip As Net.IPAddress In adapterInfo.Values
                           SetLocalIP(ip)
                           Return True
                       Next
                       Return False
                   ElseIf adapterInfo.Count = 0 Then
                       Throw New ApplicationException("No available network connections were found.")
                   Else
                       ' The splash screen is hidden first so the modal adapter dialog is not
                       ' covered by it.
                       SplashScreen.HideSplash()

                       Using dialog As New DialogSelectNetworkConnection
                           Dim item As ListViewItem
                           For Each info As KeyValuePair(Of String, Net.IPAddress) In adapterInfo
                               item = dialog.ListView1.Items.Add(info.Key)
                               item.SubItems.Add(info.Value.ToString)
                           Next
                           ' The first adapter is preselected, so pressing OK at once uses it and
                           ' SelectedItems(0) always has a row.
                           dialog.ListView1.SelectedIndices.Add(0)
                           dialog.ListView1.Focus()
                           If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                               ' Saving the adapter name, not its address, means the next start
                               ' resolves it again through LookupLocalIp4 in case the address has
                               ' changed.
                               If dialog.CheckBoxRemember.Checked Then
                                   IniFile.SaveIniSetting(SettingsInifile, SettingsKey, "localConnection", dialog.ListView1.SelectedItems(0).Text)
                               End If
                               SetLocalIP(Net.IPAddress.Parse(dialog.ListView1.SelectedItems(0).SubItems(1).Text))
                               Return True
                           Else
                               Return False
                           End If
                       End Using
                   End If
               Else
                   SetLocalIP(localAddress)
                   Return True
               End If
           Else
               SetLocalIP(Net.IPAddress.Parse(localIP))
               Return True
           End If
       End Function

       Private Sub OnMOHAnomalyNotification(ByVal message As String)
           ' Anomaly reports are marshalled to the UI thread before the message box is shown.
           BeginInvoke(New OnAnomalyDelegate(AddressOf OnMOHAnomaly), message)
       End Sub

       Private Sub OnMOHAnomaly(ByVal message As String)
           Try
               BBMessageBox.Show(message, My.Resources.AudioMOHErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
           Catch ex As Exception
               Log.General.WriteError(ex.ToString)
           End Try
       End Sub

       Private Sub PattonGatewayConfigToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PattonGatewayConfigToolStripMenuItem.Click
           Using dialog As New DialogPattonConfig
               dialog.ShowDialog()
           End Using
       End Sub

       Private Sub _TimerPurge_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _TimerPurge.Elapsed
           Try
               ' The timer may fire many times a day, but the purge runs once per calendar day.
               ' m_lastPurgeDay is set only after the purge succeeds, so after an exception the
               ' next tick tries again.
               If m_lastPurgeDay <> Today Then
                   _CallProvider.PurgeAudioRecordings()
                   ' TimeSpan.MinValue turns off pruning of the call log while audio recordings
                   ' are still purged. Otherwise entries older than Now minus PurgeCalls are
                   ' removed; for example, a 30-day span on day D keeps roughly the calls since
                   ' D-30.
                   If PurgeCalls <> TimeSpan.MinValue Then
                       Log.General.WriteLine("Purged {0} records", Data.Call.PurgeLog(Now.Subtract(PurgeCalls), Data.CoreDataProvider.DataGroup))
                   End If
                   m_lastPurgeDay = Today
               End If
           Catch ex As Exception
               Log.General.WriteError("Purge - {0}", ex.ToString)
           End Try
       End Sub

       Private Sub AlertsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlertsToolStripMenuItem.Click
           Try
               Using dialog As New DialogAlerts
                   dialog.ShowDialog()
               End Using
           Catch ex As Exception
               Log.General.WriteError(ex.ToString)
           End Try
       End Sub

       Private Sub _SettingsDialog_MainButtonRightPaddingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _SettingsDialog.MainButtonRightPaddingChanged
           ' The settings dialog sends the new value as GenericEventArgs(Of Byte), so the cast
           ' fails if any other argument type is raised.
           SetMainButtonRightPadding(CType(e, GenericEventArgs(Of Byte)).AdjustmentValue)
       End Sub
       Private Sub SetMainButtonRightPadding(ByVal adjVal As Byte)
           ' Only right padding changes, by 0 to 255 pixels from the Byte. The same value goes to
           ' each main toolbar button listed so they stay evenly spaced.
           ToolStripButtonAnswer.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonMakeCall.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonDumpMode.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonDropCall.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonLockCall.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonAcceptCalls.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonEditor.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripDropDownButtonTools.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonUpdate.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonDemo.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonDelayDump.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonRecording.Padding = New Padding(0, 0, adjVal, 0)
           ToolStripButtonNext.Padding = New Padding(0, 0, adjVal, 0)
       End Sub

       Private Sub ClockToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClockToolStripMenuItem.Click
           ToggleWindow(_ClockDock)
       End Sub
       Private Sub ToggleWindow(ByVal window As DockContent)
           ' A hidden window reappears floating, not docked in its old place; a visible one is
           ' hidden.
           If window.IsHidden Then
               window.Show(DockPanelMain, DockState.Float)
           Else
               window.Hide()
           End If
       End Sub

       Private Sub ToolStripButtonUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonUpgrade.Click
           OpenUpgradeWebPage()
       End Sub

       Private Sub _Client_RecordingNotAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Client.RecordingNotAvailable
           Dim args As CallRecordingEventArgs = CType(e, CallRecordingEventArgs)
           ' Rebuilds the same .pcm path that OnRecordingAvailable used as the Tag, so the
           ' matching menu item can be found.
           Dim fileName As String = IO.Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", args.RecordingGuid))
           Log.General.WriteLine("Call recording not available - {0}", fileName)
           Dim dropDownItem As ToolStripDropDownItem
           For Each dropDownItem In ToolStripButtonEditor.DropDownItems
               If dropDownItem.Tag.ToString = fileName Then
                   ToolStripButtonEditor.DropDownItems.Remove(dropDownItem)
                   RemoveHandler dropDownItem.Click, AddressOf Edit_Call
                   _RecordingsDownloaded.Remove(dropDownItem.Tag.ToString)
                   ' Stops right after removing the item. Going on with the For Each over a
                   ' collection that has just changed would throw.
                   Exit For
               End If
           Next
       End Sub

       Private Sub WebToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WebToolStripMenuItem.Click
           ToggleWindow(_WebDock)
       End Sub

       Private Sub ImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImageToolStripMenuItem.Click
           ToggleWindow(_ImageDock)
       End Sub

       Private Sub ToolStripButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonClose.Click
           Close()
       End Sub
       Private Sub LinesAdded(ByVal numLines As Integer)
           Log.General.WriteLine("Arrange dock forms")
           ' Lays out the dock forms for the reported number of lines, using the layout named in
           ' the settings INI or the default layout name. The dock panel is shown only after that.
           LoadDockForms(IniFile.GetIniSetting(Globals.SettingsInifile, "layout", "defaultLayout", Globals.DEFAULTLAYOUTNAME), numLines)
           DockPanelMain.Visible = True
       End Sub

       Private Sub _CallProvider_LinesAdded(ByVal numLines As Integer) Handles _CallProvider.LinesAdded
           ' LinesAdded may be raised off the UI thread, so the layout work is queued onto the
           ' form's thread.
           BeginInvoke(New LinesAddedDelegate(AddressOf LinesAdded), New Object() {numLines})
       End Sub

       Private Sub ToolStripMenuItemUnlockDocking_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemUnlockDocking.Click
           ' The menu text always names the next action: while docking is allowed it reads
           ' "Unlock", and clicking it turns docking off.
           If DockPanelMain.AllowEndUserDocking Then
               ToolStripMenuItemUnlockDocking.Text = "Un&lock docking"
               DockPanelMain.AllowEndUserDocking = False
           Else
               ToolStripMenuItemUnlockDocking.Text = "&Lock docking"
               DockPanelMain.AllowEndUserDocking = True
           End If
       End Sub
   End Class
