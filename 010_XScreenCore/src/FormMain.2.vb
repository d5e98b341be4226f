' Runs the start-up of the main window, picking a server role or a buddy role from the master
' address in the settings ini file. Load reads the licensing and buddy settings, installs a
' licence file named on the command line, builds the dock forms and the audio control, and then
' either creates the local remoting server or connects to the master. Any failure in that sequence
' ends in ApplicationExit. In buddy mode, GetBuddyDataConnection starts a worker thread running
' TestBuddyDataConnection and pumps messages until that thread sets _BuddyDataConnectionOk or the
' splash screen reports Cancel or Settings. The server shows its window through ShowForm, which is
' posted with BeginInvoke so that it runs only after Load has returned.
Imports System.Reflection
Imports System.Timers
Imports Microsoft.Win32
Imports VelroTo.Common
Imports XScreen.Core.Data
Imports PhoneBOX.Audio
Imports System.Threading
Imports System.Net.Mail
Imports System.Security.Principal
Imports VelroTo.SIP
Imports VelroTo.VX
Imports VelroTo.Sql

#Disable Warning BC42105
#Disable Warning BC42106
#Disable Warning BC42353

Partial Public MustInherit Class FormMain

    Inherits Form


    ''' <summary>
    ''' Dock forms created in Load once licensing and the call provider environment are known;
    ''' WithEvents lets Handles clauses in the class attach to their events.
    ''' </summary>
    Protected WithEvents _DirectoryDock As FormDirectory
    Protected WithEvents _ChatDock As FormChat
    Protected WithEvents _CallDetailsDock As FormCallDetails
    Protected WithEvents _LinesDock As FormLines
    Protected WithEvents _DevicesDock As FormDevices
    Protected WithEvents _ClockDock As New ClockDock
    Protected WithEvents _WebDock As New WebDock
    Protected WithEvents _ImageDock As New ImageDock
    Protected WithEvents _DockableBar As DockableBarSolo
    Private WithEvents _Client As RemotingClient
    ''' <summary>
    ''' Written only by TestBuddyDataConnection on the worker thread and polled by the loop in
    ''' GetBuddyDataConnection on the UI thread; the shown code only ever sets it to True.
    ''' </summary>
    Private _BuddyDataConnectionOk As Boolean = False
    Private _BuddyMainConnectionOk As Boolean = False
    Private _RemoteInterfaces As New List(Of RemoteInterface)
    Private _RestartOnVisibluStopped As Boolean = True
    Protected _nextClicked As Boolean = False

    Protected WithEvents _CallProvider As CallProvider

    Protected WithEvents _SettingsDialog As DialogSettings

    Private _RecordingsDownloaded As New Dictionary(Of String, Boolean)
    ''' <summary>
    ''' The interval is 60000 ms, one minute; the timer is started only on the server path, after
    ''' ServerLoadComplete.
    ''' </summary>
    Private WithEvents _TimerPurge As New Timers.Timer(60000)

    Private _CancelConnection As Boolean = False
    ''' <summary>
    ''' Captured at construction and compared in ShowForm with the screen the form actually opens
    ''' on.
    ''' </summary>
    Private _startScreen As Screen = Screen.PrimaryScreen

    ''' <summary>
    ''' The form stays out of the taskbar while hidden during start-up; ShowForm turns ShowInTaskbar
    ''' back on.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        DockPanelMain.Theme = New WeifenLuo.WinFormsUI.Docking.VS2005Theme()
        Me.ShowInTaskbar = False
    End Sub

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Start-up runs once: Mono raises Load again when ShowForm's ShowInTaskbar change
        ' recreates the handle.
        RemoveHandler Load, AddressOf FormMain_Load
        Try
            Me.Visible = False
            ' The ini value is a string (default "True") converted to Boolean; in buddy mode it is
            ' later replaced by the master's own value.
            Licensing.Lite = Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "licensing", "isLite", "True")
            ToolStripLogo.Image = Globals.ToolStripLogo
            ToolStripLogo.Width = ToolStripLogo.Image.Width
            Dim SoloServerIp As String = Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "buddy", "solo", "")
            Dim BuddyMasterIp As String = Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "buddy", "master", SoloServerIp)
            Dim BuddyMasterPort As Integer = Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "buddy", "port", Globals.BuddyPort)
            ' The /SERVER argument forces the server role even when a master address is
            ' configured.
            If String.IsNullOrEmpty(BuddyMasterIp) OrElse Settings.CommandLine.HasArgument("/SERVER") Then
                Globals.IsBuddy = False
            Else
                Globals.IsBuddy = True
                _MasterIp = CheckMasterIpOverride(BuddyMasterIp)
                ' Blocks here, pumping messages, until the data connection works or the user
                ' cancels or asks for settings; it shows its own splash, which is why the
                ' ShowSplash call below is limited to the server role.
                Me.GetBuddyDataConnection()
            End If
            Me.Icon = Globals.SplashIcon
            Try
                'Add the license
                Dim licence As String = "/lic"
                Dim CommandLineArgs As String() = Environment.GetCommandLineArgs()
                ' Any argument starting with "/lic" takes the following argument as a path, which
                ' is copied over Globals.LicenseFile, replacing any existing file; errors are only
                ' logged and start-up continues.
                For i As Integer = 0 To CommandLineArgs.Length - 1
                    If CommandLineArgs(i).StartsWith(licence) Then
                        Log.General.WriteLine("License file install required")
                        Log.General.WriteLine("License file location - {0}", CommandLineArgs(i + 1))
                        If System.IO.File.Exists(CommandLineArgs(i + 1)) Then
                            IO.File.Copy(CommandLineArgs(i + 1), Globals.LicenseFile, True)
                            Log.General.WriteLine("License file installed")
                        End If
                    End If
                Next
            Catch ex As Exception
                Log.General.WriteLine("Failed to install license file - {0}", ex.ToString)
            End Try
            ' When neither the NX nor the VX call provider is in use, the toolbar is painted red
            ' instead of the product colour.
            If Globals.NxBasedCallProvider OrElse Globals.VxBasedCallProvider Then
                ToolStripMain.BackColor = VisualLine.XScreenColour
                ToolStripMain.BackgroundImage = Nothing
                If Licensing.Lite Then
                    Me.WebToolStripMenuItem.Enabled = False
                Else
                    If Globals.IsBuddy Then ToolStripButtonEditor.Visible = False
                End If
                VisualLine.IdleColour = VisualLine.XScreenColour
            Else
                ToolStripMain.BackColor = Color.Red
            End If
            If String.IsNullOrEmpty(BuddyMasterIp) OrElse Settings.CommandLine.HasArgument("/SERVER") Then
                ShowSplash()
            End If
            InitialConfig()
            If Not ConfigureLocalIp() Then
                ApplicationExit()
                Exit Sub
            End If
            ' Buddy only, using the splash from GetBuddyDataConnection. If the splash has gone or
            ' was cancelled, the form closes. If the user chose Settings, the form only hides,
            ' because ShowSettings is already queued by BeginInvoke.
            If Globals.IsBuddy Then
                If Globals.SplashScreen Is Nothing OrElse Globals.SplashScreen.Cancel Then
                    Me.Close()
                    Exit Sub
                Else
                    If Globals.SplashScreen.Settings Then
                        Me.Hide()
                        Exit Sub
                    End If
                End If
            End If
            ' A buddy takes the lite flag from the master and saves it, so the ini default read at
            ' start-up matches on the next run; the server checks its own licence instead.
            If Globals.IsBuddy Then
                Log.General.WriteLine("Getting buddy license settings")
                Licensing.Lite = _ClientData.CoreClientData.IsLite()
                Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "licensing", "isLite", Licensing.Lite.ToString())
                Licensing.LoadBuddyLicense(GetLicenseId.GetApplicationType)
            Else
                SplashScreen.SetProgress(My.Resources.SplashCheckingLicense)
                If Not Me.CheckLicense() Then
                    ApplicationExit()
                    Exit Sub
                End If
            End If
            Me.WebToolStripMenuItem.Enabled = Not Licensing.Lite
            ' The logo and its width are applied again now that licensing has been settled.
            ToolStripLogo.Image = Globals.ToolStripLogo
            ToolStripLogo.Width = ToolStripLogo.Image.Width
            If IO.File.Exists(IO.Path.Combine(Log.CommonApplicationData, "locations.bin")) Then
                Log.General.WriteLine("Importing locations")
                Locations.ImportLocations()
            End If

            Log.General.WriteLine("Setting call provider specific environment")
            ToolStripButtonUpdate.Visible = Licensing.CheckForUpdate
            ToolStripButtonNext.Visible = Globals.NextButtonVisible
            ToolStripButtonRecording.Visible = Globals.RecordingButtonVisible
            ToolStripButtonDelayDump.Visible = Globals.DelayDumpButtonVisible
            ToolStripButtonLockCall.Visible = Globals.LockButtonVisible

            Log.General.WriteLine("Setting codecs")
            Globals.SetCodecs()
            SplashScreen.SetProgress(My.Resources.SplashLoadingLayout)

            Log.General.WriteLine("Creating dock forms")

            _DockableBar = New DockableBarSolo()
            ' Reading Handle creates the bar's native window before items are added to it and
            ' before it is handed to FormLines.
            Dim h As IntPtr = _DockableBar.Handle
            ' Copies the text and image of the first two entries of the main accept-calls
            ' drop-down onto the bar, wired to the same open-all and close-all handlers. This
            ' needs the main drop-down to hold at least two items.
            _DockableBar.ToolStripButtonAcceptCalls.DropDownItems.Add(ToolStripButtonAcceptCalls.DropDownItems.Item(0).Text, _
                                                                      ToolStripButtonAcceptCalls.DropDownItems.Item(0).Image, _
                                                                      AddressOf OpenAllToolStripMenuItem_Click)
            _DockableBar.ToolStripButtonAcceptCalls.DropDownItems(0).ImageScaling = ToolStripItemImageScaling.None

            _DockableBar.ToolStripButtonAcceptCalls.DropDownItems.Add(ToolStripButtonAcceptCalls.DropDownItems.Item(1).Text, _
                                                                      ToolStripButtonAcceptCalls.DropDownItems.Item(1).Image, _
                                                                      AddressOf CloseAllToolStripMenuItem_Click)
            _DockableBar.ToolStripButtonAcceptCalls.DropDownItems(1).ImageScaling = ToolStripItemImageScaling.None

            _DockableBar.ToolStripButtonAcceptCalls.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

            _CallLogDock = New FormCallLog()
            _DirectoryDock = New FormDirectory()
            _ChatDock = New FormChat()
            _CallDetailsDock = New FormCallDetails()
            _LinesDock = New FormLines(AddressOf Line_Clicked, AddressOf Line_Drop, AddressOf Line_Lock, AddressOf Line_Dial, AddressOf Line_Active, _DockableBar)
            _DevicesDock = CreateFormDevices()

            ToolStripMain.Renderer = New ToolStripRenderer

            SplashScreen.SetProgress(My.Resources.SplashInitialisingAudioServer)

            ' The audio control is built on this form's handle with the licence's buddy flag and
            ' device limit; its Type decides whether the diagnostics menu is shown.
            Globals.AudioControl = Globals.InitAudioControl(Me.Handle, Licensing.Buddy, Licensing.MaxDevices)

            Select Case Globals.AudioControl.Type
                Case PhoneBOX.Audio.AudioControl.AudioControlType.Native
                    DiagnToolStripMenuItem.Visible = True
                Case Else
                    DiagnToolStripMenuItem.Visible = False
            End Select

            ' A buddy licence with no master address sends the user to the buddy settings page. OK
            ' sets SignalRestart, and the application exits either way.
            If Licensing.Buddy AndAlso String.IsNullOrEmpty(_MasterIp) Then
                SplashScreen.HideSplash()
                BBMessageBox.Show(My.Resources.SettingsSoloServerRequired.Replace("Solo", Globals.ApplicationTitle), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Using dlg As New DialogSettings
                    dlg.radioBtnBuddy.Checked = True
                    CType(dlg.SettingsControls(SettingsPageType.Buddy), SettingsBuddy).TextBoxMainSolo.Focus()
                    Dim result As DialogResult = dlg.ShowDialog(Me)
                    If result = Windows.Forms.DialogResult.OK Then
                        Globals.SignalRestart = True
                    End If
                    ApplicationExit()
                    Exit Sub
                End Using
            End If

            ' The XScreen flavour hides these menus whatever was decided above, including the
            ' diagnostics item.
            If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                AudioSettingsToolStripMenuItem.Visible = False
                DiagnToolStripMenuItem.Visible = False
                PattonGatewayConfigToolStripMenuItem.Visible = False
                AccountSettingsToolStripMenuItem.Visible = False
            End If

            ' Server path. The master addresses are cleared, and a buddy-only licence throws a
            ' LicensingException, which reaches the outer general Catch, so its message is shown
            ' and the application exits.
            If Not Globals.IsBuddy Then
                BuddyMasterIp = ""
                _MasterIp = ""

                If Licensing.Buddy Then
                    Throw New LicensingException(My.Resources.LicensingOnlyBuddy, String.Empty)
                End If

                SplashScreen.SetProgress(My.Resources.SplashCheckingSettings)
                Log.General.WriteLine("Checking settings")
                If Not CheckServerSettings() Then
                    ApplicationExit()
                    Exit Sub
                End If

                SplashScreen.SetProgress(My.Resources.SplashCreatingObjects)

                ' The Catch clauses are tested in order. A CallProviderException opens the
                ' connection settings; an ApplicationException shows its message; an
                ' OperationCanceledException exits silently; anything else is logged in full
                ' before the message box.
                Try
                    If Not Globals.IsBuddy Then
                        _ServerData = New RemotingServerData()
                        _ServerData.InitStandardRemoting()
                    End If
                    InitRemotingServer(BuddyMasterPort)
                Catch ex As CallProviderException
                    ConfirmConnectionSettings(ex.Message)
                    Exit Sub
                Catch ex As ApplicationException
                    Log.General.WriteError("Creating remoting server - {0}", ex.Message)
                    SplashScreen.HideSplash()
                    BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ApplicationExit()
                    Exit Sub
                Catch ex As OperationCanceledException
                    ApplicationExit()
                    Exit Sub
                Catch ex As Exception
                    Log.General.WriteError("Creating remoting server - {0}", ex.ToString)
                    SplashScreen.HideSplash()
                    BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ApplicationExit()
                    Exit Sub
                End Try

                ' Reached only when the remoting server was created; the purge timer starts after
                ' the load is complete.
                ServerLoadComplete()
                _TimerPurge.Start()
            Else
                ' Buddy path: the disconnect item is hidden, the buddy settings are checked, and
                ' then the main application connection is made to the master.
                Log.General.WriteLine("Checking settings")
                Me.DisconnectBuddyToolStripMenuItem.Visible = False
                If Not CheckBuddySettings() Then
                    ApplicationExit()
                    Exit Sub
                End If
                SplashScreen.SetProgress(My.Resources.SplashConnecting)
                ConnectMainApp()
            End If

            _CallLogDock.SetControlsForLicenseModel()

            Me.ToolStripButtonUpgrade.Visible = False
            ' For the XScreen flavour only. A lite licence shows the upgrade button unchanged;
            ' otherwise a licence about to expire shows it labelled "Renew".
            If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                If Licensing.Lite Then
                    Me.ToolStripButtonUpgrade.Visible = True
                ElseIf Licensing.AboutToExpire() Then
                    Me.ToolStripButtonUpgrade.Visible = True
                    Me.ToolStripButtonUpgrade.Text = "Renew"
                End If
            End If
            ' CByte raises for text that is not a number from 0 to 255, and the outer Catch then
            ' ends start-up.
            SetMainButtonRightPadding(CByte(Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "layout", "MainButtonRightPadding", "0")))

            ' Only the server shows the window at this point, once Load has returned: under Mono a
            ' handle recreated inside Load leaves the first window on screen.
            If Not Globals.IsBuddy Then
                ' The backup agent runs only on the server.
                _BackupAgent = New AccessBackupAgent()
                _BackupAgent.StartAgent()
                BeginInvoke(New MethodInvoker(AddressOf ShowForm))
            End If

        Catch cpe As CallProviderException
            ' A CallProviderException raised outside the inner Try lands here and opens the
            ' settings dialog, which always exits.
            ConfirmConnectionSettings(cpe.Message)
        Catch ex As Exception
            SplashScreen.HideSplash()
            Log.General.WriteError(ex.ToString)
            BBMessageBox.Show(ex.Message, My.Resources.ErrorStartingTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ApplicationExit()
        Finally
            Try
            Catch ex1 As Exception
            End Try
        End Try

    End Sub

    Private Sub ShowForm()
        ' Under Mono this change recreates the handle, and the dock panel's windows come back with
        ' its auto-hide strip over the docks unless the panel is hidden meanwhile.
        DockPanelMain.Visible = False
        Me.ShowInTaskbar = True
        DockPanelMain.Visible = True
        Dim formWindowsState As FormWindowState = FormWindowState.Normal
        ' The fullscreen setting defaults to "true" and is compared case-insensitively; any other
        ' value gives a normal window.
        If Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "layout", "fullscreen", "true").ToLower = "true" Then
            formWindowsState = FormWindowState.Maximized
        End If
        Me.WindowState = formWindowsState
        Me.Show()

        Try

            ' Screen.FromControl reports the screen that holds most of the form, so the move
            ' happens only when that screen differs from _startScreen.
            If Not _startScreen.Equals(Screen.FromControl(Me)) Then
                Log.General.WriteLine("Attempting application to display on {0}", _startScreen.DeviceName)
                Dim h As Int32
                h = Me.Handle.ToInt32
                ' The window is resized to the whole working area of the chosen screen (through
                ' Windows Forms: USER32 does not exist under Mono). A failure is only logged.
                Me.Bounds = _startScreen.WorkingArea
            End If

        Catch ex As Exception
            Log.General.WriteError("Failed to set start screen - " & ex.ToString)
        End Try


        ' The splash is disposed only after the window is shown and brought to the front, so it
        ' covers the gap while the form appears.
        Me.BringToFront()

        DisposeSplash()
    End Sub
    ''' <summary>
    ''' Shows the message, then opens the settings on the XScreen page with the call provider
    ''' address focused. OK sets SignalRestart, and the application exits in every case.
    ''' </summary>
    Private Sub ConfirmConnectionSettings(ByVal msg As String)
        BBMessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Using dlg As New DialogSettings
            dlg.radioBtnXScreen.Checked = True
            CType(dlg.SettingsControls(SettingsPageType.XScreen), SettingsXScreen).TextBoxCallProviderIP.Focus()
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Globals.SignalRestart = True
            End If
        End Using
        ApplicationExit()
    End Sub


    ''' <summary>
    ''' Clearing the global matters because the Is Nothing checks in Load and
    ''' TestBuddyDataConnection read it to tell that there is no splash.
    ''' </summary>
    Private Sub DisposeSplash()
        If Not Globals.SplashScreen Is Nothing Then
            Globals.SplashScreen.Dispose()
            Globals.SplashScreen = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The worker thread matters only in buddy mode. On a restart with a splash, the progress text
    ''' is updated, the thread is aborted and the loop spins until it ends. Without a restart,
    ''' Environment.Exit(0) ends the whole process at once, worker thread included. In the remaining
    ''' cases Application.Exit closes the forms.
    ''' </summary>
    Public Sub ApplicationExit()

        If _DataConnectionThread IsNot Nothing Then
            If Globals.SignalRestart Then
                If Globals.SplashScreen IsNot Nothing Then
                    SplashScreen.SetProgress(My.Resources.RestartingPleaseWait)
                    _DataConnectionThread.Abort()
                    Do While _DataConnectionThread.IsAlive
                    Loop
                End If
            Else
                Environment.Exit(0)
            End If
        End If

        Windows.Forms.Application.Exit()

    End Sub
    ''' <summary>
    ''' Runs on the worker thread. Each attempt builds a new RemotingClientData for _MasterIp,
    ''' publishes it to CoreDataProvider and makes a GetIniSetting call as a round-trip probe; any
    ''' exception counts as a failed attempt. It retries until it succeeds or the splash is gone,
    ''' cancelled or switched to settings.
    ''' </summary>
    Private Sub TestBuddyDataConnection()
        Do
            Try
                _ClientData = New RemotingClientData(_MasterIp)
                Data.CoreDataProvider.CoreClientDataConnection = _ClientData
                _ClientData.CoreClientData.GetIniSetting(Nothing, Nothing, Nothing)
                _BuddyDataConnectionOk = True
                Exit Sub
            Catch ex As Exception
                If Globals.SplashScreen Is Nothing OrElse Globals.SplashScreen.Cancel OrElse Globals.SplashScreen.Settings Then
                    Exit Sub
                End If
                SplashScreen.SetProgress(String.Format(My.Resources.SplashBuddyConnectionRetrying, _MasterIp))
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' Runs on the UI thread and shows the splash in its buddy form, then polls with DoEvents so
    ''' the splash buttons keep working. It returns on success; Cancel calls ApplicationExit;
    ''' Settings queues ShowSettings and returns, leaving Load to hide the form.
    ''' </summary>
    Private Sub GetBuddyDataConnection()

        ShowSplash(True)
        SplashScreen.SetProgress(String.Format(My.Resources.SplashBuddyConnecting, _MasterIp))

        Application.DoEvents()

        ' Stored in _DataConnectionThread so ApplicationExit can abort it or end the process
        ' around it.
        _DataConnectionThread = New Thread(AddressOf TestBuddyDataConnection)
        _DataConnectionThread.Start()
        Do
            Application.DoEvents()
            If _BuddyDataConnectionOk Then Exit Sub
            If Globals.SplashScreen.Cancel Then
                Me.ApplicationExit()
                Exit Sub
            End If
            If Globals.SplashScreen.Settings Then
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.ShowSettings))
                Exit Sub
            End If
        Loop

    End Sub

End Class
#Enable Warning BC42105
#Enable Warning BC42106
#Enable Warning BC42353
