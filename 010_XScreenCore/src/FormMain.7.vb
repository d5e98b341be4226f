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

End Class
