<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashScreen))
        Me.LabelVersion = New System.Windows.Forms.Label
        Me.Copyright = New System.Windows.Forms.Label
        Me.LabelProgress = New System.Windows.Forms.Label
        Me.LabelCancel = New System.Windows.Forms.Label
        Me.LabelSettings = New System.Windows.Forms.Label
        Me.labelLicenseInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LabelVersion
        '
        resources.ApplyResources(Me.LabelVersion, "LabelVersion")
        Me.LabelVersion.BackColor = System.Drawing.Color.Transparent
        Me.LabelVersion.ForeColor = System.Drawing.Color.White
        Me.LabelVersion.Name = "LabelVersion"
        '
        'Copyright
        '
        resources.ApplyResources(Me.Copyright, "Copyright")
        Me.Copyright.BackColor = System.Drawing.Color.Transparent
        Me.Copyright.ForeColor = System.Drawing.Color.White
        Me.Copyright.Name = "Copyright"
        '
        'LabelProgress
        '
        resources.ApplyResources(Me.LabelProgress, "LabelProgress")
        Me.LabelProgress.BackColor = System.Drawing.Color.Transparent
        Me.LabelProgress.ForeColor = System.Drawing.Color.White
        Me.LabelProgress.Name = "LabelProgress"
        '
        'LabelCancel
        '
        resources.ApplyResources(Me.LabelCancel, "LabelCancel")
        Me.LabelCancel.BackColor = System.Drawing.Color.Transparent
        Me.LabelCancel.ForeColor = System.Drawing.Color.White
        Me.LabelCancel.Name = "LabelCancel"
        '
        'LabelSettings
        '
        resources.ApplyResources(Me.LabelSettings, "LabelSettings")
        Me.LabelSettings.BackColor = System.Drawing.Color.Transparent
        Me.LabelSettings.ForeColor = System.Drawing.Color.White
        Me.LabelSettings.Name = "LabelSettings"
        '
        'labelLicenseInfo
        '
        resources.ApplyResources(Me.labelLicenseInfo, "labelLicenseInfo")
        Me.labelLicenseInfo.BackColor = System.Drawing.Color.Transparent
        Me.labelLicenseInfo.ForeColor = System.Drawing.Color.White
        Me.labelLicenseInfo.Name = "labelLicenseInfo"
        '
        'SplashScreen
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Global.XScreen.Core.My.Resources.Resources.Solo_splash
        Me.ControlBox = False
        Me.Controls.Add(Me.labelLicenseInfo)
        Me.Controls.Add(Me.LabelSettings)
        Me.Controls.Add(Me.LabelVersion)
        Me.Controls.Add(Me.LabelCancel)
        Me.Controls.Add(Me.LabelProgress)
        Me.Controls.Add(Me.Copyright)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents Copyright As System.Windows.Forms.Label
    Friend WithEvents LabelProgress As System.Windows.Forms.Label
    Friend WithEvents LabelCancel As System.Windows.Forms.Label
    Friend WithEvents LabelSettings As System.Windows.Forms.Label
    Friend WithEvents labelLicenseInfo As System.Windows.Forms.Label
End Class
