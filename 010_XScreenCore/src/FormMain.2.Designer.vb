Partial MustInherit Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveLayoutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CallDetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PhonebookToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DevicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadLayoutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LinesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DockPanelMain As WeifenLuo.WinFormsUI.Docking.DockPanel
    Friend WithEvents ToolStripButtonUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanelToolbars As System.Windows.Forms.Panel
    Friend WithEvents ToolStripButtonMini As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMain As XScreen.Core.SoloToolstrip
    Friend WithEvents ToolStripMenuItemBuddySeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AdminToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents AccountSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents AudioSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenConfiglogFilesFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadNewLicenseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableAdminToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeAdminPasswordToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeneralSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripLogo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripPaddingLogo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButtonDemo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonAcceptCalls As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents OpenAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DirectoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonEditor As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItemSendLogs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DiagnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PattonGatewayConfigToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectBuddyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlertsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClockToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonUpgrade As System.Windows.Forms.ToolStripButton
    Friend WithEvents WebToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripButtonDelayDump As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripButtonNext As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripButtonRecording As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonLockCall As XScreen.Core.ToolstripButtonLock
    Friend WithEvents ToolStripButtonClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItemUnlockDocking As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonExport As System.Windows.Forms.ToolStripButton

    Protected WithEvents _CallLogDock As XScreen.Core.FormCallLog

End Class
