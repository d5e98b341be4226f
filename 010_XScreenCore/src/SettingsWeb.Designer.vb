<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsWeb
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.groupBoxSettings = New System.Windows.Forms.GroupBox()
        Me.CheckBoxShowAddressBar = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEnableRefreshInterval = New System.Windows.Forms.CheckBox()
        Me.LabelRefreshIntervalInfo = New System.Windows.Forms.Label()
        Me.ButtonTestUrlInBrowser = New System.Windows.Forms.Button()
        Me.NumericUpDownRefreshInterval = New System.Windows.Forms.NumericUpDown()
        Me.LabelRefreshInterval = New System.Windows.Forms.Label()
        Me.TextBoxDefaultUrl = New System.Windows.Forms.TextBox()
        Me.LabelDefaultUrl = New System.Windows.Forms.Label()
        Me.groupBoxSettings.SuspendLayout()
        CType(Me.NumericUpDownRefreshInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.CheckBoxShowAddressBar)
        Me.groupBoxSettings.Controls.Add(Me.CheckBoxEnableRefreshInterval)
        Me.groupBoxSettings.Controls.Add(Me.LabelRefreshIntervalInfo)
        Me.groupBoxSettings.Controls.Add(Me.ButtonTestUrlInBrowser)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownRefreshInterval)
        Me.groupBoxSettings.Controls.Add(Me.LabelRefreshInterval)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxDefaultUrl)
        Me.groupBoxSettings.Controls.Add(Me.LabelDefaultUrl)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Web Settings"
        '
        'CheckBoxShowAddressBar
        '
        Me.CheckBoxShowAddressBar.AutoSize = True
        Me.CheckBoxShowAddressBar.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.CheckBoxShowAddressBar.Location = New System.Drawing.Point(10, 118)
        Me.CheckBoxShowAddressBar.Name = "CheckBoxShowAddressBar"
        Me.CheckBoxShowAddressBar.Size = New System.Drawing.Size(123, 18)
        Me.CheckBoxShowAddressBar.TabIndex = 2
        Me.CheckBoxShowAddressBar.Text = "Show address bar?"
        Me.CheckBoxShowAddressBar.UseVisualStyleBackColor = True
        '
        'CheckBoxEnableRefreshInterval
        '
        Me.CheckBoxEnableRefreshInterval.AutoSize = True
        Me.CheckBoxEnableRefreshInterval.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.CheckBoxEnableRefreshInterval.Location = New System.Drawing.Point(10, 142)
        Me.CheckBoxEnableRefreshInterval.Name = "CheckBoxEnableRefreshInterval"
        Me.CheckBoxEnableRefreshInterval.Size = New System.Drawing.Size(179, 18)
        Me.CheckBoxEnableRefreshInterval.TabIndex = 3
        Me.CheckBoxEnableRefreshInterval.Text = "Enable automatic page refresh?"
        Me.CheckBoxEnableRefreshInterval.UseVisualStyleBackColor = True
        '
        'LabelRefreshIntervalInfo
        '
        Me.LabelRefreshIntervalInfo.AutoSize = True
        Me.LabelRefreshIntervalInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRefreshIntervalInfo.Location = New System.Drawing.Point(168, 170)
        Me.LabelRefreshIntervalInfo.Name = "LabelRefreshIntervalInfo"
        Me.LabelRefreshIntervalInfo.Size = New System.Drawing.Size(154, 13)
        Me.LabelRefreshIntervalInfo.TabIndex = 73
        Me.LabelRefreshIntervalInfo.Text = "(between 30 and 600 seconds)"
        '
        'ButtonTestUrlInBrowser
        '
        Me.ButtonTestUrlInBrowser.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonTestUrlInBrowser.Location = New System.Drawing.Point(117, 74)
        Me.ButtonTestUrlInBrowser.Name = "ButtonTestUrlInBrowser"
        Me.ButtonTestUrlInBrowser.Size = New System.Drawing.Size(270, 25)
        Me.ButtonTestUrlInBrowser.TabIndex = 1
        Me.ButtonTestUrlInBrowser.Text = "View In Browser"
        Me.ButtonTestUrlInBrowser.UseVisualStyleBackColor = True
        '
        'NumericUpDownRefreshInterval
        '
        Me.NumericUpDownRefreshInterval.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownRefreshInterval.Location = New System.Drawing.Point(117, 167)
        Me.NumericUpDownRefreshInterval.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.NumericUpDownRefreshInterval.Minimum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.NumericUpDownRefreshInterval.Name = "NumericUpDownRefreshInterval"
        Me.NumericUpDownRefreshInterval.Size = New System.Drawing.Size(45, 20)
        Me.NumericUpDownRefreshInterval.TabIndex = 4
        Me.NumericUpDownRefreshInterval.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'LabelRefreshInterval
        '
        Me.LabelRefreshInterval.AutoSize = True
        Me.LabelRefreshInterval.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelRefreshInterval.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelRefreshInterval.Location = New System.Drawing.Point(7, 169)
        Me.LabelRefreshInterval.Name = "LabelRefreshInterval"
        Me.LabelRefreshInterval.Size = New System.Drawing.Size(87, 14)
        Me.LabelRefreshInterval.TabIndex = 71
        Me.LabelRefreshInterval.Text = "Refresh Interval:"
        '
        'TextBoxDefaultUrl
        '
        Me.TextBoxDefaultUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxDefaultUrl.Location = New System.Drawing.Point(117, 25)
        Me.TextBoxDefaultUrl.Multiline = True
        Me.TextBoxDefaultUrl.Name = "TextBoxDefaultUrl"
        Me.TextBoxDefaultUrl.Size = New System.Drawing.Size(270, 47)
        Me.TextBoxDefaultUrl.TabIndex = 0
        '
        'LabelDefaultUrl
        '
        Me.LabelDefaultUrl.AutoSize = True
        Me.LabelDefaultUrl.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelDefaultUrl.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDefaultUrl.Location = New System.Drawing.Point(7, 28)
        Me.LabelDefaultUrl.Name = "LabelDefaultUrl"
        Me.LabelDefaultUrl.Size = New System.Drawing.Size(60, 14)
        Me.LabelDefaultUrl.TabIndex = 69
        Me.LabelDefaultUrl.Text = "Default Url:"
        '
        'SettingsWeb
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsWeb"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        CType(Me.NumericUpDownRefreshInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents LabelRefreshIntervalInfo As System.Windows.Forms.Label
    Friend WithEvents ButtonTestUrlInBrowser As System.Windows.Forms.Button
    Friend WithEvents NumericUpDownRefreshInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelRefreshInterval As System.Windows.Forms.Label
    Friend WithEvents TextBoxDefaultUrl As System.Windows.Forms.TextBox
    Friend WithEvents LabelDefaultUrl As System.Windows.Forms.Label
    Friend WithEvents CheckBoxEnableRefreshInterval As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowAddressBar As System.Windows.Forms.CheckBox

End Class
