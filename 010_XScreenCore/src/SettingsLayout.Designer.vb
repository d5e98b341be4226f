<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsLayout
    Inherits System.Windows.Forms.UserControl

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.groupBoxSettings = New System.Windows.Forms.GroupBox()
        Me.TextBoxMaxLines = New System.Windows.Forms.TextBox()
        Me.TextBoxDeviceHeight = New System.Windows.Forms.TextBox()
        Me.TextBoxDeviceWidth = New System.Windows.Forms.TextBox()
        Me.TextBoxLineHeight = New System.Windows.Forms.TextBox()
        Me.TextBoxLineWidth = New System.Windows.Forms.TextBox()
        Me.TrackBarAdjustButtonSpacing = New System.Windows.Forms.TrackBar()
        Me.chkUnavailable = New System.Windows.Forms.CheckBox()
        Me.chkIsFullScreenMode = New System.Windows.Forms.CheckBox()
        Me.groupBoxSettings.SuspendLayout()
        CType(Me.TrackBarAdjustButtonSpacing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.TextBoxMaxLines)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxDeviceHeight)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxDeviceWidth)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxLineHeight)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxLineWidth)
        Me.groupBoxSettings.Controls.Add(Me.TrackBarAdjustButtonSpacing)
        Me.groupBoxSettings.Controls.Add(Me.chkUnavailable)
        Me.groupBoxSettings.Controls.Add(Me.chkIsFullScreenMode)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 270)
        Me.groupBoxSettings.TabIndex = 0
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Layout Settings"
        '
        'TextBoxMaxLines
        '
        Me.TextBoxMaxLines.Location = New System.Drawing.Point(136, 25)
        Me.TextBoxMaxLines.Name = "TextBoxMaxLines"
        Me.TextBoxMaxLines.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxMaxLines.TabIndex = 0
        '
        'TextBoxDeviceHeight
        '
        Me.TextBoxDeviceHeight.Location = New System.Drawing.Point(136, 55)
        Me.TextBoxDeviceHeight.Name = "TextBoxDeviceHeight"
        Me.TextBoxDeviceHeight.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxDeviceHeight.TabIndex = 1
        '
        'TextBoxDeviceWidth
        '
        Me.TextBoxDeviceWidth.Location = New System.Drawing.Point(136, 85)
        Me.TextBoxDeviceWidth.Name = "TextBoxDeviceWidth"
        Me.TextBoxDeviceWidth.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxDeviceWidth.TabIndex = 2
        '
        'TextBoxLineHeight
        '
        Me.TextBoxLineHeight.Location = New System.Drawing.Point(136, 115)
        Me.TextBoxLineHeight.Name = "TextBoxLineHeight"
        Me.TextBoxLineHeight.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxLineHeight.TabIndex = 3
        '
        'TextBoxLineWidth
        '
        Me.TextBoxLineWidth.Location = New System.Drawing.Point(136, 145)
        Me.TextBoxLineWidth.Name = "TextBoxLineWidth"
        Me.TextBoxLineWidth.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxLineWidth.TabIndex = 4
        '
        'TrackBarAdjustButtonSpacing
        '
        Me.TrackBarAdjustButtonSpacing.Location = New System.Drawing.Point(136, 175)
        Me.TrackBarAdjustButtonSpacing.Maximum = 255
        Me.TrackBarAdjustButtonSpacing.Name = "TrackBarAdjustButtonSpacing"
        Me.TrackBarAdjustButtonSpacing.Size = New System.Drawing.Size(242, 45)
        Me.TrackBarAdjustButtonSpacing.TabIndex = 5
        Me.TrackBarAdjustButtonSpacing.TickFrequency = 15
        '
        'chkUnavailable
        '
        Me.chkUnavailable.AutoSize = True
        Me.chkUnavailable.Location = New System.Drawing.Point(10, 220)
        Me.chkUnavailable.Name = "chkUnavailable"
        Me.chkUnavailable.TabIndex = 6
        Me.chkUnavailable.Text = "Show unavailable lines"
        '
        'chkIsFullScreenMode
        '
        Me.chkIsFullScreenMode.AutoSize = True
        Me.chkIsFullScreenMode.Location = New System.Drawing.Point(10, 243)
        Me.chkIsFullScreenMode.Name = "chkIsFullScreenMode"
        Me.chkIsFullScreenMode.TabIndex = 7
        Me.chkIsFullScreenMode.Text = "Start in full screen mode"
        '
        'SettingsLayout
        '
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Name = "SettingsLayout"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        CType(Me.TrackBarAdjustButtonSpacing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxMaxLines As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDeviceHeight As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDeviceWidth As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLineHeight As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLineWidth As System.Windows.Forms.TextBox
    Friend WithEvents TrackBarAdjustButtonSpacing As System.Windows.Forms.TrackBar
    Friend WithEvents chkUnavailable As System.Windows.Forms.CheckBox
    Friend WithEvents chkIsFullScreenMode As System.Windows.Forms.CheckBox
End Class
