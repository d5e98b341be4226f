<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsHandset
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
        Me.Label16 = New System.Windows.Forms.Label()
        Me.groupBoxSettings = New System.Windows.Forms.GroupBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.TextBoxHandsetExternalIp = New System.Windows.Forms.TextBox()
        Me.LabelHandsetLastRegistered = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.NumericUpDownLocalHandsetPort = New System.Windows.Forms.NumericUpDown()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.TextBoxHandsetUsername = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.TextBoxHandsetDomain = New System.Windows.Forms.TextBox()
        Me.CheckBoxHandsetAutoAnswer = New System.Windows.Forms.CheckBox()
        Me.CheckBoxHandsetEnabled = New System.Windows.Forms.CheckBox()
        Me.groupBoxSettings.SuspendLayout()
        CType(Me.NumericUpDownLocalHandsetPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label16.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label16.Location = New System.Drawing.Point(291, 80)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(0, 13)
        Me.Label16.TabIndex = 59
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.Label55)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxHandsetExternalIp)
        Me.groupBoxSettings.Controls.Add(Me.LabelHandsetLastRegistered)
        Me.groupBoxSettings.Controls.Add(Me.Label57)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownLocalHandsetPort)
        Me.groupBoxSettings.Controls.Add(Me.Label58)
        Me.groupBoxSettings.Controls.Add(Me.Label59)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxHandsetUsername)
        Me.groupBoxSettings.Controls.Add(Me.Label60)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxHandsetDomain)
        Me.groupBoxSettings.Controls.Add(Me.CheckBoxHandsetAutoAnswer)
        Me.groupBoxSettings.Controls.Add(Me.CheckBoxHandsetEnabled)
        Me.groupBoxSettings.Controls.Add(Me.Label16)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Handset Settings"
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label55.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label55.Location = New System.Drawing.Point(14, 131)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(101, 14)
        Me.Label55.TabIndex = 71
        Me.Label55.Text = "External IP Address"
        '
        'TextBoxHandsetExternalIp
        '
        Me.TextBoxHandsetExternalIp.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxHandsetExternalIp.Location = New System.Drawing.Point(122, 128)
        Me.TextBoxHandsetExternalIp.Name = "TextBoxHandsetExternalIp"
        Me.TextBoxHandsetExternalIp.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxHandsetExternalIp.TabIndex = 70
        Me.TextBoxHandsetExternalIp.Text = "(auto)"
        '
        'LabelHandsetLastRegistered
        '
        Me.LabelHandsetLastRegistered.AutoSize = True
        Me.LabelHandsetLastRegistered.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelHandsetLastRegistered.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelHandsetLastRegistered.Location = New System.Drawing.Point(119, 155)
        Me.LabelHandsetLastRegistered.Name = "LabelHandsetLastRegistered"
        Me.LabelHandsetLastRegistered.Size = New System.Drawing.Size(80, 14)
        Me.LabelHandsetLastRegistered.TabIndex = 69
        Me.LabelHandsetLastRegistered.Text = "Last registered"
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label57.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label57.Location = New System.Drawing.Point(14, 155)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(64, 14)
        Me.Label57.TabIndex = 68
        Me.Label57.Text = "Registration"
        '
        'NumericUpDownLocalHandsetPort
        '
        Me.NumericUpDownLocalHandsetPort.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownLocalHandsetPort.Location = New System.Drawing.Point(122, 102)
        Me.NumericUpDownLocalHandsetPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NumericUpDownLocalHandsetPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownLocalHandsetPort.Name = "NumericUpDownLocalHandsetPort"
        Me.NumericUpDownLocalHandsetPort.Size = New System.Drawing.Size(65, 20)
        Me.NumericUpDownLocalHandsetPort.TabIndex = 66
        Me.NumericUpDownLocalHandsetPort.Value = New Decimal(New Integer() {5060, 0, 0, 0})
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label58.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label58.Location = New System.Drawing.Point(14, 104)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(55, 14)
        Me.Label58.TabIndex = 67
        Me.Label58.Text = "Local port"
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label59.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label59.Location = New System.Drawing.Point(228, 79)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(18, 14)
        Me.Label59.TabIndex = 64
        Me.Label59.Text = "@"
        '
        'TextBoxHandsetUsername
        '
        Me.TextBoxHandsetUsername.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxHandsetUsername.Location = New System.Drawing.Point(122, 76)
        Me.TextBoxHandsetUsername.Name = "TextBoxHandsetUsername"
        Me.TextBoxHandsetUsername.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxHandsetUsername.TabIndex = 62
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label60.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label60.Location = New System.Drawing.Point(14, 79)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(81, 14)
        Me.Label60.TabIndex = 65
        Me.Label60.Text = "User @ domain"
        '
        'TextBoxHandsetDomain
        '
        Me.TextBoxHandsetDomain.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxHandsetDomain.Location = New System.Drawing.Point(252, 76)
        Me.TextBoxHandsetDomain.Name = "TextBoxHandsetDomain"
        Me.TextBoxHandsetDomain.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxHandsetDomain.TabIndex = 63
        '
        'CheckBoxHandsetAutoAnswer
        '
        Me.CheckBoxHandsetAutoAnswer.AutoSize = True
        Me.CheckBoxHandsetAutoAnswer.Checked = True
        Me.CheckBoxHandsetAutoAnswer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxHandsetAutoAnswer.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.CheckBoxHandsetAutoAnswer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxHandsetAutoAnswer.Location = New System.Drawing.Point(15, 53)
        Me.CheckBoxHandsetAutoAnswer.Name = "CheckBoxHandsetAutoAnswer"
        Me.CheckBoxHandsetAutoAnswer.Size = New System.Drawing.Size(90, 18)
        Me.CheckBoxHandsetAutoAnswer.TabIndex = 61
        Me.CheckBoxHandsetAutoAnswer.Text = "Auto answer"
        Me.CheckBoxHandsetAutoAnswer.UseVisualStyleBackColor = True
        '
        'CheckBoxHandsetEnabled
        '
        Me.CheckBoxHandsetEnabled.AutoSize = True
        Me.CheckBoxHandsetEnabled.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.CheckBoxHandsetEnabled.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxHandsetEnabled.Location = New System.Drawing.Point(16, 30)
        Me.CheckBoxHandsetEnabled.Name = "CheckBoxHandsetEnabled"
        Me.CheckBoxHandsetEnabled.Size = New System.Drawing.Size(107, 18)
        Me.CheckBoxHandsetEnabled.TabIndex = 60
        Me.CheckBoxHandsetEnabled.Text = "Handset enabled"
        Me.CheckBoxHandsetEnabled.UseVisualStyleBackColor = True
        '
        'SettingsHandset
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsHandset"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        CType(Me.NumericUpDownLocalHandsetPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents TextBoxHandsetExternalIp As System.Windows.Forms.TextBox
    Friend WithEvents LabelHandsetLastRegistered As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownLocalHandsetPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents TextBoxHandsetUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents TextBoxHandsetDomain As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxHandsetAutoAnswer As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxHandsetEnabled As System.Windows.Forms.CheckBox

End Class
