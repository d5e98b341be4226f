<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsBuddy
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
        Me.TextBoxBuddyDevicePrefix = New System.Windows.Forms.TextBox()
        Me.LabelDevicePrefix = New System.Windows.Forms.Label()
        Me.TextBoxMainSolo = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.groupBoxSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.TextBoxBuddyDevicePrefix)
        Me.groupBoxSettings.Controls.Add(Me.LabelDevicePrefix)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxMainSolo)
        Me.groupBoxSettings.Controls.Add(Me.Label62)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(14, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Buddy Settings"
        '
        'TextBoxBuddyDevicePrefix
        '
        Me.TextBoxBuddyDevicePrefix.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxBuddyDevicePrefix.Location = New System.Drawing.Point(171, 54)
        Me.TextBoxBuddyDevicePrefix.MaxLength = 1
        Me.TextBoxBuddyDevicePrefix.Name = "TextBoxBuddyDevicePrefix"
        Me.TextBoxBuddyDevicePrefix.Size = New System.Drawing.Size(24, 20)
        Me.TextBoxBuddyDevicePrefix.TabIndex = 15
        '
        'LabelDevicePrefix
        '
        Me.LabelDevicePrefix.AutoSize = True
        Me.LabelDevicePrefix.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelDevicePrefix.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDevicePrefix.Location = New System.Drawing.Point(7, 57)
        Me.LabelDevicePrefix.Name = "LabelDevicePrefix"
        Me.LabelDevicePrefix.Size = New System.Drawing.Size(121, 14)
        Me.LabelDevicePrefix.TabIndex = 16
        Me.LabelDevicePrefix.Text = "Device prefix character"
        '
        'TextBoxMainSolo
        '
        Me.TextBoxMainSolo.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxMainSolo.Location = New System.Drawing.Point(171, 28)
        Me.TextBoxMainSolo.MaxLength = 50
        Me.TextBoxMainSolo.Name = "TextBoxMainSolo"
        Me.TextBoxMainSolo.Size = New System.Drawing.Size(216, 20)
        Me.TextBoxMainSolo.TabIndex = 13
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label62.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label62.Location = New System.Drawing.Point(7, 31)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(106, 14)
        Me.Label62.TabIndex = 14
        Me.Label62.Text = "Master to connect to"
        '
        'SettingsBuddy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsBuddy"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TextBoxBuddyDevicePrefix As System.Windows.Forms.TextBox
    Friend WithEvents LabelDevicePrefix As System.Windows.Forms.Label
    Friend WithEvents TextBoxMainSolo As System.Windows.Forms.TextBox
    Friend WithEvents Label62 As System.Windows.Forms.Label

End Class
