Imports WeifenLuo.WinFormsUI.Docking


Partial Class FormMain
    Inherits Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.PanelToolbars = New System.Windows.Forms.Panel
        Me.ToolStripMain = New XScreen.Core.SoloToolstrip
        Me.ToolStripButtonAnswer = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonMakeCall = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonDumpMode = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonDropCall = New XScreen.Core.ToolstripButtonHangup
        Me.ToolStripButtonLockCall = New XScreen.Core.ToolstripButtonLock
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonAcceptCalls = New System.Windows.Forms.ToolStripDropDownButton
        Me.OpenAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonDelayDump = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonRecording = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonNext = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonEditor = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripDropDownButtonTools = New System.Windows.Forms.ToolStripDropDownButton
        Me.AdminToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GeneralSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AccountSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AudioSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PattonGatewayConfigToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DiagnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.OpenConfiglogFilesFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemSendLogs = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadNewLicenseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChangeAdminPasswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EnableAdminToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AlertsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemUnlockDocking = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CallDetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PhonebookToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClockToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DevicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LinesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WebToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.DisconnectBuddyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemBuddySeparator = New System.Windows.Forms.ToolStripSeparator
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonUpdate = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLogo = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripPaddingLogo = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripButtonMini = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonDemo = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonUpgrade = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonClose = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonExport = New System.Windows.Forms.ToolStripButton
        Me.DockPanelMain = New WeifenLuo.WinFormsUI.Docking.DockPanel
        Me.PanelToolbars.SuspendLayout()
        Me.ToolStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelToolbars
        '
        Me.PanelToolbars.Controls.Add(Me.ToolStripMain)
        resources.ApplyResources(Me.PanelToolbars, "PanelToolbars")
        Me.PanelToolbars.Name = "PanelToolbars"
        '
        'ToolStripMain
        '
        Me.ToolStripMain.AllowDrop = True
        resources.ApplyResources(Me.ToolStripMain, "ToolStripMain")
        Me.ToolStripMain.BackColor = System.Drawing.Color.Red
        Me.ToolStripMain.BackgroundImage = My.Resources.Resources.BG_tile
        Me.ToolStripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonAnswer, Me.ToolStripButtonMakeCall, Me.ToolStripSeparator3, Me.ToolStripButtonDumpMode, Me.ToolStripSeparator2, Me.ToolStripButtonDropCall, Me.ToolStripButtonLockCall, Me.ToolStripSeparator1, Me.ToolStripButtonAcceptCalls, Me.ToolStripButtonDelayDump, Me.ToolStripButtonRecording, Me.ToolStripButtonNext, Me.ToolStripSeparator4, Me.ToolStripButtonEditor, Me.ToolStripDropDownButtonTools, Me.ToolStripSeparator7, Me.ToolStripButtonUpdate, Me.ToolStripLogo, Me.ToolStripPaddingLogo, Me.ToolStripButtonMini, Me.ToolStripButtonDemo, Me.ToolStripButtonUpgrade, Me.ToolStripButtonExport, Me.ToolStripButtonClose})
        Me.ToolStripMain.Name = "ToolStripMain"
        '
        'ToolStripButtonAnswer
        '
        Me.ToolStripButtonAnswer.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonAnswer.Image = My.Resources.Resources.phone_pick_up
        resources.ApplyResources(Me.ToolStripButtonAnswer, "ToolStripButtonAnswer")
        Me.ToolStripButtonAnswer.Name = "ToolStripButtonAnswer"
        '
        'ToolStripButtonMakeCall
        '
        Me.ToolStripButtonMakeCall.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonMakeCall.Image = My.Resources.Resources.phone_call
        resources.ApplyResources(Me.ToolStripButtonMakeCall, "ToolStripButtonMakeCall")
        Me.ToolStripButtonMakeCall.Name = "ToolStripButtonMakeCall"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripButtonDumpMode
        '
        Me.ToolStripButtonDumpMode.CheckOnClick = True
        Me.ToolStripButtonDumpMode.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonDumpMode.Image = My.Resources.Resources.garbage_error
        resources.ApplyResources(Me.ToolStripButtonDumpMode, "ToolStripButtonDumpMode")
        Me.ToolStripButtonDumpMode.Name = "ToolStripButtonDumpMode"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripButtonDropCall
        '
        Me.ToolStripButtonDropCall.AllowDrop = True
        Me.ToolStripButtonDropCall.CheckOnClick = True
        Me.ToolStripButtonDropCall.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonDropCall.Image = My.Resources.Resources.phone_hang_up
        resources.ApplyResources(Me.ToolStripButtonDropCall, "ToolStripButtonDropCall")
        Me.ToolStripButtonDropCall.Name = "ToolStripButtonDropCall"
        '
        'ToolStripButtonLockCall
        '
        Me.ToolStripButtonLockCall.AllowDrop = True
        Me.ToolStripButtonLockCall.CheckOnClick = True
        Me.ToolStripButtonLockCall.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonLockCall.Image = My.Resources.Resources.lock
        resources.ApplyResources(Me.ToolStripButtonLockCall, "ToolStripButtonLockCall")
        Me.ToolStripButtonLockCall.Name = "ToolStripButtonLockCall"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripButtonAcceptCalls
        '
        Me.ToolStripButtonAcceptCalls.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenAllToolStripMenuItem, Me.CloseAllToolStripMenuItem, Me.ToolStripSeparator5})
        Me.ToolStripButtonAcceptCalls.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonAcceptCalls.Image = My.Resources.Resources.trafficlight_green
        resources.ApplyResources(Me.ToolStripButtonAcceptCalls, "ToolStripButtonAcceptCalls")
        Me.ToolStripButtonAcceptCalls.Name = "ToolStripButtonAcceptCalls"
        '
        'OpenAllToolStripMenuItem
        '
        Me.OpenAllToolStripMenuItem.Image = My.Resources.Resources.trafficlight_green
        resources.ApplyResources(Me.OpenAllToolStripMenuItem, "OpenAllToolStripMenuItem")
        Me.OpenAllToolStripMenuItem.Name = "OpenAllToolStripMenuItem"
        '
        'CloseAllToolStripMenuItem
        '
        Me.CloseAllToolStripMenuItem.Image = My.Resources.Resources.trafficlight_red
        resources.ApplyResources(Me.CloseAllToolStripMenuItem, "CloseAllToolStripMenuItem")
        Me.CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ToolStripButtonDelayDump
        '
        Me.ToolStripButtonDelayDump.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.ToolStripButtonDelayDump, "ToolStripButtonDelayDump")
        Me.ToolStripButtonDelayDump.Name = "ToolStripButtonDelayDump"
        '
        'ToolStripButtonRecording
        '
        Me.ToolStripButtonRecording.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.ToolStripButtonRecording, "ToolStripButtonRecording")
        Me.ToolStripButtonRecording.Name = "ToolStripButtonRecording"
        '
        'ToolStripButtonNext
        '
        Me.ToolStripButtonNext.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.ToolStripButtonNext, "ToolStripButtonNext")
        Me.ToolStripButtonNext.Name = "ToolStripButtonNext"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ToolStripButtonEditor
        '
        resources.ApplyResources(Me.ToolStripButtonEditor, "ToolStripButtonEditor")
        Me.ToolStripButtonEditor.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonEditor.Image = My.Resources.Resources.oszillograph1
        Me.ToolStripButtonEditor.Name = "ToolStripButtonEditor"
        '
        'ToolStripDropDownButtonTools
        '
        Me.ToolStripDropDownButtonTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AdminToolStripMenuItem, Me.EnableAdminToolStripMenuItem, Me.AlertsToolStripMenuItem, Me.ToolStripMenuItem2, Me.SaveLayoutToolStripMenuItem, Me.LoadLayoutToolStripMenuItem, Me.ToolStripMenuItemUnlockDocking, Me.WindowsToolStripMenuItem, Me.ToolStripMenuItem1, Me.DisconnectBuddyToolStripMenuItem, Me.ToolStripMenuItemBuddySeparator, Me.AboutToolStripMenuItem})
        Me.ToolStripDropDownButtonTools.ForeColor = System.Drawing.Color.White
        Me.ToolStripDropDownButtonTools.Image = My.Resources.Resources.wrench
        resources.ApplyResources(Me.ToolStripDropDownButtonTools, "ToolStripDropDownButtonTools")
        Me.ToolStripDropDownButtonTools.Name = "ToolStripDropDownButtonTools"
        '
        'AdminToolStripMenuItem
        '
        Me.AdminToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GeneralSettingsToolStripMenuItem, Me.AccountSettingsToolStripMenuItem, Me.AudioSettingsToolStripMenuItem, Me.PattonGatewayConfigToolStripMenuItem, Me.DiagnToolStripMenuItem, Me.ToolStripSeparator6, Me.OpenConfiglogFilesFolderToolStripMenuItem, Me.ToolStripMenuItemSendLogs, Me.LoadNewLicenseToolStripMenuItem, Me.ChangeAdminPasswordToolStripMenuItem})
        Me.AdminToolStripMenuItem.Name = "AdminToolStripMenuItem"
        resources.ApplyResources(Me.AdminToolStripMenuItem, "AdminToolStripMenuItem")
        '
        'GeneralSettingsToolStripMenuItem
        '
        Me.GeneralSettingsToolStripMenuItem.Name = "GeneralSettingsToolStripMenuItem"
        resources.ApplyResources(Me.GeneralSettingsToolStripMenuItem, "GeneralSettingsToolStripMenuItem")
        '
        'AccountSettingsToolStripMenuItem
        '
        Me.AccountSettingsToolStripMenuItem.Name = "AccountSettingsToolStripMenuItem"
        resources.ApplyResources(Me.AccountSettingsToolStripMenuItem, "AccountSettingsToolStripMenuItem")
        '
        'AudioSettingsToolStripMenuItem
        '
        Me.AudioSettingsToolStripMenuItem.Name = "AudioSettingsToolStripMenuItem"
        resources.ApplyResources(Me.AudioSettingsToolStripMenuItem, "AudioSettingsToolStripMenuItem")
        '
        'PattonGatewayConfigToolStripMenuItem
        '
        Me.PattonGatewayConfigToolStripMenuItem.Name = "PattonGatewayConfigToolStripMenuItem"
        resources.ApplyResources(Me.PattonGatewayConfigToolStripMenuItem, "PattonGatewayConfigToolStripMenuItem")
        '
        'DiagnToolStripMenuItem
        '
        Me.DiagnToolStripMenuItem.Name = "DiagnToolStripMenuItem"
        resources.ApplyResources(Me.DiagnToolStripMenuItem, "DiagnToolStripMenuItem")
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'OpenConfiglogFilesFolderToolStripMenuItem
        '
        Me.OpenConfiglogFilesFolderToolStripMenuItem.Name = "OpenConfiglogFilesFolderToolStripMenuItem"
        resources.ApplyResources(Me.OpenConfiglogFilesFolderToolStripMenuItem, "OpenConfiglogFilesFolderToolStripMenuItem")
        '
        'ToolStripMenuItemSendLogs
        '
        Me.ToolStripMenuItemSendLogs.Name = "ToolStripMenuItemSendLogs"
        resources.ApplyResources(Me.ToolStripMenuItemSendLogs, "ToolStripMenuItemSendLogs")
        '
        'LoadNewLicenseToolStripMenuItem
        '
        Me.LoadNewLicenseToolStripMenuItem.Name = "LoadNewLicenseToolStripMenuItem"
        resources.ApplyResources(Me.LoadNewLicenseToolStripMenuItem, "LoadNewLicenseToolStripMenuItem")
        '
        'ChangeAdminPasswordToolStripMenuItem
        '
        Me.ChangeAdminPasswordToolStripMenuItem.Name = "ChangeAdminPasswordToolStripMenuItem"
        resources.ApplyResources(Me.ChangeAdminPasswordToolStripMenuItem, "ChangeAdminPasswordToolStripMenuItem")
        '
        'EnableAdminToolStripMenuItem
        '
        Me.EnableAdminToolStripMenuItem.Checked = True
        Me.EnableAdminToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EnableAdminToolStripMenuItem.Name = "EnableAdminToolStripMenuItem"
        resources.ApplyResources(Me.EnableAdminToolStripMenuItem, "EnableAdminToolStripMenuItem")
        '
        'AlertsToolStripMenuItem
        '
        Me.AlertsToolStripMenuItem.Name = "AlertsToolStripMenuItem"
        resources.ApplyResources(Me.AlertsToolStripMenuItem, "AlertsToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'SaveLayoutToolStripMenuItem
        '
        Me.SaveLayoutToolStripMenuItem.Name = "SaveLayoutToolStripMenuItem"
        resources.ApplyResources(Me.SaveLayoutToolStripMenuItem, "SaveLayoutToolStripMenuItem")
        '
        'LoadLayoutToolStripMenuItem
        '
        Me.LoadLayoutToolStripMenuItem.Name = "LoadLayoutToolStripMenuItem"
        resources.ApplyResources(Me.LoadLayoutToolStripMenuItem, "LoadLayoutToolStripMenuItem")
        '
        'ToolStripMenuItemUnlockDocking
        '
        Me.ToolStripMenuItemUnlockDocking.Name = "ToolStripMenuItemUnlockDocking"
        resources.ApplyResources(Me.ToolStripMenuItemUnlockDocking, "ToolStripMenuItemUnlockDocking")
        '
        'WindowsToolStripMenuItem
        '
        Me.WindowsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CallDetailsToolStripMenuItem, Me.PhonebookToolStripMenuItem, Me.ChatToolStripMenuItem, Me.ClockToolStripMenuItem, Me.DevicesToolStripMenuItem, Me.DirectoryToolStripMenuItem, Me.LinesToolStripMenuItem, Me.WebToolStripMenuItem, Me.ImageToolStripMenuItem})
        Me.WindowsToolStripMenuItem.Name = "WindowsToolStripMenuItem"
        resources.ApplyResources(Me.WindowsToolStripMenuItem, "WindowsToolStripMenuItem")
        '
        'CallDetailsToolStripMenuItem
        '
        Me.CallDetailsToolStripMenuItem.Name = "CallDetailsToolStripMenuItem"
        resources.ApplyResources(Me.CallDetailsToolStripMenuItem, "CallDetailsToolStripMenuItem")
        '
        'PhonebookToolStripMenuItem
        '
        Me.PhonebookToolStripMenuItem.Name = "PhonebookToolStripMenuItem"
        resources.ApplyResources(Me.PhonebookToolStripMenuItem, "PhonebookToolStripMenuItem")
        '
        'ChatToolStripMenuItem
        '
        Me.ChatToolStripMenuItem.Name = "ChatToolStripMenuItem"
        resources.ApplyResources(Me.ChatToolStripMenuItem, "ChatToolStripMenuItem")
        '
        'ClockToolStripMenuItem
        '
        Me.ClockToolStripMenuItem.Name = "ClockToolStripMenuItem"
        resources.ApplyResources(Me.ClockToolStripMenuItem, "ClockToolStripMenuItem")
        '
        'DevicesToolStripMenuItem
        '
        Me.DevicesToolStripMenuItem.Name = "DevicesToolStripMenuItem"
        resources.ApplyResources(Me.DevicesToolStripMenuItem, "DevicesToolStripMenuItem")
        '
        'DirectoryToolStripMenuItem
        '
        Me.DirectoryToolStripMenuItem.Name = "DirectoryToolStripMenuItem"
        resources.ApplyResources(Me.DirectoryToolStripMenuItem, "DirectoryToolStripMenuItem")
        '
        'LinesToolStripMenuItem
        '
        Me.LinesToolStripMenuItem.Name = "LinesToolStripMenuItem"
        resources.ApplyResources(Me.LinesToolStripMenuItem, "LinesToolStripMenuItem")
        '
        'WebToolStripMenuItem
        '
        Me.WebToolStripMenuItem.Name = "WebToolStripMenuItem"
        resources.ApplyResources(Me.WebToolStripMenuItem, "WebToolStripMenuItem")
        '
        'ImageToolStripMenuItem
        '
        Me.ImageToolStripMenuItem.Name = "ImageToolStripMenuItem"
        resources.ApplyResources(Me.ImageToolStripMenuItem, "ImageToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'DisconnectBuddyToolStripMenuItem
        '
        Me.DisconnectBuddyToolStripMenuItem.Name = "DisconnectBuddyToolStripMenuItem"
        resources.ApplyResources(Me.DisconnectBuddyToolStripMenuItem, "DisconnectBuddyToolStripMenuItem")
        '
        'ToolStripMenuItemBuddySeparator
        '
        Me.ToolStripMenuItemBuddySeparator.Name = "ToolStripMenuItemBuddySeparator"
        resources.ApplyResources(Me.ToolStripMenuItemBuddySeparator, "ToolStripMenuItemBuddySeparator")
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        resources.ApplyResources(Me.AboutToolStripMenuItem, "AboutToolStripMenuItem")
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        '
        'ToolStripButtonUpdate
        '
        Me.ToolStripButtonUpdate.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonUpdate.Image = My.Resources.Resources.box_software
        resources.ApplyResources(Me.ToolStripButtonUpdate, "ToolStripButtonUpdate")
        Me.ToolStripButtonUpdate.Name = "ToolStripButtonUpdate"
        '
        'ToolStripLogo
        '
        Me.ToolStripLogo.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripLogo, "ToolStripLogo")
        Me.ToolStripLogo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripLogo.Image = My.Resources.Resources.PB_logo
        Me.ToolStripLogo.Name = "ToolStripLogo"
        '
        'ToolStripPaddingLogo
        '
        Me.ToolStripPaddingLogo.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripPaddingLogo, "ToolStripPaddingLogo")
        Me.ToolStripPaddingLogo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripPaddingLogo.Name = "ToolStripPaddingLogo"
        '
        'ToolStripButtonMini
        '
        Me.ToolStripButtonMini.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButtonMini.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonMini.Image = My.Resources.Resources.up_down
        resources.ApplyResources(Me.ToolStripButtonMini, "ToolStripButtonMini")
        Me.ToolStripButtonMini.Name = "ToolStripButtonMini"
        '
        'ToolStripButtonDemo
        '
        Me.ToolStripButtonDemo.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonDemo.Image = My.Resources.Resources.magic_wand
        resources.ApplyResources(Me.ToolStripButtonDemo, "ToolStripButtonDemo")
        Me.ToolStripButtonDemo.Name = "ToolStripButtonDemo"
        '
        'ToolStripButtonUpgrade
        '
        Me.ToolStripButtonUpgrade.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.ToolStripButtonUpgrade, "ToolStripButtonUpgrade")
        Me.ToolStripButtonUpgrade.Name = "ToolStripButtonUpgrade"
        '
        'ToolStripButtonClose
        '
        Me.ToolStripButtonClose.ForeColor = System.Drawing.Color.White
        Me.ToolStripButtonClose.Image = My.Resources.Resources.closeapp
        resources.ApplyResources(Me.ToolStripButtonClose, "ToolStripButtonClose")
        Me.ToolStripButtonClose.Name = "ToolStripButtonClose"
        Me.ToolStripButtonClose.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'ToolStripButtonExport
        '
        Me.ToolStripButtonExport.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.ToolStripButtonExport.Image = My.Resources.Resources.database_go
        resources.ApplyResources(Me.ToolStripButtonExport, "ToolStripButtonExport")
        Me.ToolStripButtonExport.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.ToolStripButtonExport.Name = "ToolStripButtonExport"
        '
        'DockPanelMain
        '
        Me.DockPanelMain.ActiveAutoHideContent = Nothing
        resources.ApplyResources(Me.DockPanelMain, "DockPanelMain")
        Me.DockPanelMain.DockBottomPortion = 0.5
        Me.DockPanelMain.DockLeftPortion = 0.5
        Me.DockPanelMain.DockRightPortion = 0.5
        Me.DockPanelMain.DockTopPortion = 0.5
        Me.DockPanelMain.DocumentStyle = WeifenLuo.WinFormsUI.Docking.DocumentStyle.DockingWindow
        Me.DockPanelMain.Name = "DockPanelMain"
        Me.DockPanelMain.ShowDocumentIcon = True
        '
        'FormMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.Controls.Add(Me.PanelToolbars)
        Me.Controls.Add(Me.DockPanelMain)
        Me.DoubleBuffered = True
        Me.Name = "FormMain"
        Me.PanelToolbars.ResumeLayout(False)
        Me.ToolStripMain.ResumeLayout(False)
        Me.ToolStripMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStripButtonMakeCall As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDropCall As ToolstripButtonHangup
    Friend WithEvents ToolStripButtonAnswer As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDumpMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDropDownButtonTools As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
End Class
