Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' FormMain members that the other pieces call: start-up configuration, the Windows menu, the
''' accept-calls light, the dock layout loader's lookup, the settings dialog and the buddy's
''' disconnect from its master.
''' </summary>
Partial Public MustInherit Class FormMain

    ''' <summary>
    ''' The day of the last purge of recordings and call log; the purge timer purges at most once a day.
    ''' </summary>
    Private m_lastPurgeDay As Date

    ''' <summary>
    ''' Cursors, dock fonts and the audio folder. The cursor icons are found beside FormMain, the
    ''' base type of the program's main form.
    ''' </summary>
    Private Sub InitialConfig()
        Globals.Init(Me.GetType)
    End Sub

    ''' <summary>
    ''' Takes the window out of its pane as a floating window; a closed window comes back floating.
    ''' </summary>
    Private Sub Undock(ByVal window As DockContent)
        window.Show(DockPanelMain, DockState.Float)
    End Sub

    ''' <summary>
    ''' Green while any line accepts calls, red when all are closed.
    ''' </summary>
    Private Sub SetAcceptCallsToolbarIcon()
        Dim accepting As Boolean = False
        If _CallProvider IsNot Nothing Then
            For Each line As VirtualLine In _CallProvider.Lines.Values
                accepting = accepting OrElse line.AcceptCalls
            Next
        End If
        ToolStripButtonAcceptCalls.Image = If(accepting, My.Resources.trafficlight_green, My.Resources.trafficlight_red)
        If _DockableBar IsNot Nothing Then _DockableBar.ToolStripButtonAcceptCalls.Image = ToolStripButtonAcceptCalls.Image
    End Sub

    ''' <summary>
    ''' A layout names each window by its type (DockContent's persist string); a window whose own
    ''' type is derived, such as the program's devices form, also answers to its base type's name.
    ''' Unknown names give Nothing, and the layout leaves them out.
    ''' </summary>
    Private Function DeserializeDockContent(ByVal persistString As String) As IDockContent
        For Each window As DockContent In New DockContent() {_CallLogDock, _ChatDock, _CallDetailsDock, _LinesDock, _DevicesDock, _DirectoryDock, _ClockDock, _WebDock, _ImageDock}
            Dim type As Type = If(window Is Nothing, Nothing, window.GetType)
            Do While type IsNot Nothing
                If type.ToString = persistString Then Return window
                type = type.BaseType
            Loop
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows _SettingsDialog; OK restarts the application so that the saved settings take effect.
    ''' </summary>
    Protected Sub ShowSettingsDialog()
        If _SettingsDialog.ShowDialog(Me) = DialogResult.OK Then
            Globals.SignalRestart = True
            ApplicationExit()
        End If
    End Sub

    Public Overridable Sub GeneralSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GeneralSettingsToolStripMenuItem.Click
        _SettingsDialog = New DialogSettings
        ShowSettingsDialog()
    End Sub

    ''' <summary>
    ''' A buddy that loses its master restarts, which connects to the master again; not while closing.
    ''' </summary>
    Private Sub _Client_Disconnected(ByVal sender As Object, ByVal e As EventArgs) Handles _Client.Disconnected
        If _Closing Then Exit Sub
        Log.General.WriteWarning("Disconnected from the master - restarting")
        BeginInvoke(New MethodInvoker(AddressOf RestartApplication))
    End Sub

    ''' <summary>
    ''' F3 and the button set whether a device that must take a call drops, instead of holds, its call.
    ''' </summary>
    Private Sub ToolStripButtonDumpMode_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonDumpMode.CheckedChanged
        If _CallProvider IsNot Nothing Then _CallProvider.DumpMode = ToolStripButtonDumpMode.Checked
    End Sub

    Private Sub _CallProvider_AcceptCallsChanged(ByVal sender As Object, ByVal e As AcceptCallsChangedEventArgs) Handles _CallProvider.AcceptCallsChanged
        BeginInvoke(New ChangeAcceptCallsModeDelegate(Sub(args) SetAcceptCallsToolbarIcon()), e)
    End Sub

    ''' <summary>
    ''' The sender is the line whose call the details dock is to show. A report of the call already
    ''' shown leaves the dock, and the field being typed in, as they are.
    ''' </summary>
    Private Sub _CallProvider_SwitchCallDetails(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.SwitchCallDetails
        Dim line As VirtualLine = CType(sender, VirtualLine)
        If line.HasSession AndAlso line.PhonecallSession.Phonecall IsNot _CallDetailsDock.CurrentCall Then BeginInvoke(New FormCallDetails.SetCallDelegate(AddressOf _CallDetailsDock.SetCall), line.PhonecallSession.Phonecall, line.PhonecallSession, True, True, True)
    End Sub

    ''' <summary>
    ''' A buddy learns of a recording made on the master.
    ''' </summary>
    Private Sub _CallProvider_CallRecordingAvailable(ByVal sender As Object, ByVal e As CallRecordingEventArgs) Handles _CallProvider.CallRecordingAvailable
        BeginInvoke(New OnRecordingAvailableClientDelegate(Sub(args) OnRecordingAvailable(args.AudioRecordingEventArgs)), e)
    End Sub

    Private Sub _DevicesDock_RecordingAvailable(ByVal sender As Object, ByVal e As PhoneBOX.Audio.RecordingAvailableEventArgs) Handles _DevicesDock.RecordingAvailable
        BeginInvoke(New OnRecordingAvailableDelegate(AddressOf OnRecordingAvailable), e)
    End Sub

    ''' <summary>
    ''' The dock panel stays hidden from the clearing of the lines until LinesAdded lays it out again.
    ''' </summary>
    Private Sub _CallProvider_LinesCleared(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.LinesCleared
        BeginInvoke(New MethodInvoker(Sub() DockPanelMain.Visible = False))
    End Sub

    ''' <summary>
    ''' The master has disconnected this buddy: no reconnecting, the user is told and the buddy exits.
    ''' </summary>
    Private Sub _CallProvider_ServerForcedDisconnect(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.ServerForcedDisconnect
        If _Client IsNot Nothing Then RemoveHandler _Client.Disconnected, AddressOf _Client_Disconnected
        BeginInvoke(New MethodInvoker(Sub()
                                          BBMessageBox.Show("The master has disconnected this buddy.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                          ApplicationExit()
                                      End Sub))
    End Sub

    Private Sub ToolStripButtonUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonUpdate.Click
        Globals.OpenUpdateWebsite(False)
    End Sub

    Private Sub ToolStripButtonDemo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonDemo.Click
        _CallProvider.MakeDemoCall(String.Empty)
    End Sub

    ''' <summary>
    ''' Shows the compact bar and minimises the main window; a second click hides the bar again.
    ''' </summary>
    Private Sub ToolStripButtonMini_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButtonMini.Click
        _DockableBar.Visible = Not _DockableBar.Visible
        If _DockableBar.Visible Then WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Installs a licence file as /lic does; the restart checks it.
    ''' </summary>
    Private Sub LoadNewLicenseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadNewLicenseToolStripMenuItem.Click
        Using dialog As New OpenFileDialog With {.Filter = String.Format("Licence (*{0})|*{0}", Globals.LicenseExtension)}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            IO.File.Copy(dialog.FileName, Globals.LicenseFile, True)
        End Using
        Globals.SignalRestart = True
        ApplicationExit()
    End Sub

    ''' <summary>
    ''' The admin password is kept as a SHA-256 hash in the ini; none is set at first.
    ''' </summary>
    Private Shared Function AdminPasswordHash(ByVal password As String) As String
        Using sha As New Security.Cryptography.SHA256Managed
            Return Convert.ToBase64String(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(password)))
        End Using
    End Function

    ''' <summary>
    ''' Turning admin on asks for the admin password, if one is set; the Admin menu follows the check.
    ''' </summary>
    Private Sub EnableAdminToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EnableAdminToolStripMenuItem.Click
        Dim stored As String = IniFile.GetIniSetting(Globals.SettingsInifile, "admin", "password", "")
        If Not EnableAdminToolStripMenuItem.Checked AndAlso stored <> "" Then
            Using dialog As New DialogPassword
                If AdminPasswordHash(dialog.ShowDialog()) <> stored Then
                    BBMessageBox.Show(My.Resources.DialPasswordIncorrect, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End Using
        End If
        EnableAdminToolStripMenuItem.Checked = Not EnableAdminToolStripMenuItem.Checked
        AdminToolStripMenuItem.Enabled = EnableAdminToolStripMenuItem.Checked
    End Sub

    Private Sub ChangeAdminPasswordToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChangeAdminPasswordToolStripMenuItem.Click
        Using dialog As New DialogPassword
            Dim password As String = dialog.ShowDialog()
            If password <> "" Then IniFile.SaveIniSetting(Globals.SettingsInifile, "admin", "password", AdminPasswordHash(password))
        End Using
    End Sub

    ''' <summary>
    ''' Load layout lists the built-in layout and the saved ones each time the Tools menu opens.
    ''' </summary>
    Private Sub ToolStripDropDownButtonTools_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripDropDownButtonTools.DropDownOpening
        LoadLayoutToolStripMenuItem.DropDownItems.Clear()
        LoadLayoutToolStripMenuItem.DropDownItems.Add(Globals.DEFAULTLAYOUTNAME, Nothing, AddressOf LoadLayoutToolStripMenuItem_SubItemClick)
        If IO.Directory.Exists(Log.CommonApplicationData) Then
            For Each file As String In IO.Directory.GetFiles(Log.CommonApplicationData, "*.soloLayout")
                LoadLayoutToolStripMenuItem.DropDownItems.Add(IO.Path.GetFileNameWithoutExtension(file), Nothing, AddressOf LoadLayoutToolStripMenuItem_SubItemClick)
            Next
        End If
    End Sub

End Class
