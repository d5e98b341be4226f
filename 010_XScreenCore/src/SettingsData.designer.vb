<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsData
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
        Me.checkBoxHighlight = New System.Windows.Forms.CheckBox()
        Me.LabelTimeoutLimit = New System.Windows.Forms.Label()
        Me.LabelShowTimeout = New System.Windows.Forms.Label()
        Me.NumericUpShowTimeout = New System.Windows.Forms.NumericUpDown()
        Me.LabelEmailFrom = New System.Windows.Forms.Label()
        Me.TextBoxEmailFrom = New System.Windows.Forms.TextBox()
        Me.TextBoxSmtpServer = New System.Windows.Forms.TextBox()
        Me.LabelPrizeInfoEmail = New System.Windows.Forms.Label()
        Me.TextBoxPrizeInfoEmail = New System.Windows.Forms.TextBox()
        Me.LabelSMTPServer = New System.Windows.Forms.Label()
        Me.LabelPurgeLimit = New System.Windows.Forms.Label()
        Me.labelPurge = New System.Windows.Forms.Label()
        Me.NumericUpDownPurgeCalls = New System.Windows.Forms.NumericUpDown()
        Me.TextBoxSoloGroup = New System.Windows.Forms.TextBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.groupBoxSettings.SuspendLayout()
        CType(Me.NumericUpShowTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownPurgeCalls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.checkBoxHighlight)
        Me.groupBoxSettings.Controls.Add(Me.LabelTimeoutLimit)
        Me.groupBoxSettings.Controls.Add(Me.LabelShowTimeout)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpShowTimeout)
        Me.groupBoxSettings.Controls.Add(Me.LabelEmailFrom)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxEmailFrom)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxSmtpServer)
        Me.groupBoxSettings.Controls.Add(Me.LabelPrizeInfoEmail)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxPrizeInfoEmail)
        Me.groupBoxSettings.Controls.Add(Me.LabelSMTPServer)
        Me.groupBoxSettings.Controls.Add(Me.LabelPurgeLimit)
        Me.groupBoxSettings.Controls.Add(Me.labelPurge)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownPurgeCalls)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxSoloGroup)
        Me.groupBoxSettings.Controls.Add(Me.Label68)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(14, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Data Settings"
        '
        'checkBoxHighlight
        '
        Me.checkBoxHighlight.AutoSize = True
        Me.checkBoxHighlight.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxHighlight.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkBoxHighlight.Location = New System.Drawing.Point(10, 55)
        Me.checkBoxHighlight.Name = "checkBoxHighlight"
        Me.checkBoxHighlight.Size = New System.Drawing.Size(167, 18)
        Me.checkBoxHighlight.TabIndex = 24
        Me.checkBoxHighlight.Text = "Highlight show specific fields"
        Me.checkBoxHighlight.UseVisualStyleBackColor = True
        '
        'LabelTimeoutLimit
        '
        Me.LabelTimeoutLimit.AutoSize = True
        Me.LabelTimeoutLimit.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelTimeoutLimit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelTimeoutLimit.Location = New System.Drawing.Point(236, 107)
        Me.LabelTimeoutLimit.Name = "LabelTimeoutLimit"
        Me.LabelTimeoutLimit.Size = New System.Drawing.Size(116, 14)
        Me.LabelTimeoutLimit.TabIndex = 23
        Me.LabelTimeoutLimit.Text = "hours. (0 = no timeout)"
        '
        'LabelShowTimeout
        '
        Me.LabelShowTimeout.AutoSize = True
        Me.LabelShowTimeout.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelShowTimeout.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelShowTimeout.Location = New System.Drawing.Point(11, 107)
        Me.LabelShowTimeout.Name = "LabelShowTimeout"
        Me.LabelShowTimeout.Size = New System.Drawing.Size(138, 14)
        Me.LabelShowTimeout.TabIndex = 21
        Me.LabelShowTimeout.Text = "Show specific data timeout"
        '
        'NumericUpShowTimeout
        '
        Me.NumericUpShowTimeout.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpShowTimeout.Location = New System.Drawing.Point(162, 105)
        Me.NumericUpShowTimeout.Name = "NumericUpShowTimeout"
        Me.NumericUpShowTimeout.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpShowTimeout.TabIndex = 16
        Me.NumericUpShowTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpShowTimeout.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'LabelEmailFrom
        '
        Me.LabelEmailFrom.AutoSize = True
        Me.LabelEmailFrom.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelEmailFrom.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelEmailFrom.Location = New System.Drawing.Point(11, 162)
        Me.LabelEmailFrom.Name = "LabelEmailFrom"
        Me.LabelEmailFrom.Size = New System.Drawing.Size(99, 14)
        Me.LabelEmailFrom.TabIndex = 20
        Me.LabelEmailFrom.Text = "Email from address"
        '
        'TextBoxEmailFrom
        '
        Me.TextBoxEmailFrom.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxEmailFrom.Location = New System.Drawing.Point(162, 159)
        Me.TextBoxEmailFrom.MaxLength = 50
        Me.TextBoxEmailFrom.Name = "TextBoxEmailFrom"
        Me.TextBoxEmailFrom.Size = New System.Drawing.Size(216, 20)
        Me.TextBoxEmailFrom.TabIndex = 18
        '
        'TextBoxSmtpServer
        '
        Me.TextBoxSmtpServer.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxSmtpServer.Location = New System.Drawing.Point(162, 133)
        Me.TextBoxSmtpServer.MaxLength = 50
        Me.TextBoxSmtpServer.Name = "TextBoxSmtpServer"
        Me.TextBoxSmtpServer.Size = New System.Drawing.Size(216, 20)
        Me.TextBoxSmtpServer.TabIndex = 17
        '
        'LabelPrizeInfoEmail
        '
        Me.LabelPrizeInfoEmail.AutoSize = True
        Me.LabelPrizeInfoEmail.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelPrizeInfoEmail.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelPrizeInfoEmail.Location = New System.Drawing.Point(11, 188)
        Me.LabelPrizeInfoEmail.Name = "LabelPrizeInfoEmail"
        Me.LabelPrizeInfoEmail.Size = New System.Drawing.Size(134, 14)
        Me.LabelPrizeInfoEmail.TabIndex = 18
        Me.LabelPrizeInfoEmail.Text = "Email prize info to address"
        '
        'TextBoxPrizeInfoEmail
        '
        Me.TextBoxPrizeInfoEmail.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxPrizeInfoEmail.Location = New System.Drawing.Point(162, 185)
        Me.TextBoxPrizeInfoEmail.MaxLength = 50
        Me.TextBoxPrizeInfoEmail.Name = "TextBoxPrizeInfoEmail"
        Me.TextBoxPrizeInfoEmail.Size = New System.Drawing.Size(216, 20)
        Me.TextBoxPrizeInfoEmail.TabIndex = 19
        '
        'LabelSMTPServer
        '
        Me.LabelSMTPServer.AutoSize = True
        Me.LabelSMTPServer.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelSMTPServer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelSMTPServer.Location = New System.Drawing.Point(11, 136)
        Me.LabelSMTPServer.Name = "LabelSMTPServer"
        Me.LabelSMTPServer.Size = New System.Drawing.Size(70, 14)
        Me.LabelSMTPServer.TabIndex = 15
        Me.LabelSMTPServer.Text = "SMTP Server"
        '
        'LabelPurgeLimit
        '
        Me.LabelPurgeLimit.AutoSize = True
        Me.LabelPurgeLimit.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelPurgeLimit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelPurgeLimit.Location = New System.Drawing.Point(236, 80)
        Me.LabelPurgeLimit.Name = "LabelPurgeLimit"
        Me.LabelPurgeLimit.Size = New System.Drawing.Size(106, 14)
        Me.LabelPurgeLimit.TabIndex = 14
        Me.LabelPurgeLimit.Text = "days. (0 = no purge)"
        '
        'labelPurge
        '
        Me.labelPurge.AutoSize = True
        Me.labelPurge.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelPurge.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelPurge.Location = New System.Drawing.Point(11, 80)
        Me.labelPurge.Name = "labelPurge"
        Me.labelPurge.Size = New System.Drawing.Size(86, 14)
        Me.labelPurge.TabIndex = 12
        Me.labelPurge.Text = "Purge calls after"
        '
        'NumericUpDownPurgeCalls
        '
        Me.NumericUpDownPurgeCalls.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownPurgeCalls.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownPurgeCalls.Location = New System.Drawing.Point(162, 78)
        Me.NumericUpDownPurgeCalls.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NumericUpDownPurgeCalls.Name = "NumericUpDownPurgeCalls"
        Me.NumericUpDownPurgeCalls.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownPurgeCalls.TabIndex = 13
        Me.NumericUpDownPurgeCalls.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpDownPurgeCalls.Value = New Decimal(New Integer() {1000, 0, 0, 0})
        '
        'TextBoxSoloGroup
        '
        Me.TextBoxSoloGroup.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxSoloGroup.Location = New System.Drawing.Point(162, 30)
        Me.TextBoxSoloGroup.MaxLength = 50
        Me.TextBoxSoloGroup.Name = "TextBoxSoloGroup"
        Me.TextBoxSoloGroup.Size = New System.Drawing.Size(216, 20)
        Me.TextBoxSoloGroup.TabIndex = 11
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label68.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label68.Location = New System.Drawing.Point(11, 33)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(60, 14)
        Me.Label68.TabIndex = 10
        Me.Label68.Text = "Data group"
        '
        'SettingsData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsData"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        CType(Me.NumericUpShowTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownPurgeCalls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents LabelEmailFrom As System.Windows.Forms.Label
    Friend WithEvents TextBoxEmailFrom As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxSmtpServer As System.Windows.Forms.TextBox
    Friend WithEvents LabelPrizeInfoEmail As System.Windows.Forms.Label
    Friend WithEvents TextBoxPrizeInfoEmail As System.Windows.Forms.TextBox
    Friend WithEvents LabelSMTPServer As System.Windows.Forms.Label
    Friend WithEvents LabelPurgeLimit As System.Windows.Forms.Label
    Friend WithEvents labelPurge As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownPurgeCalls As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBoxSoloGroup As System.Windows.Forms.TextBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents LabelTimeoutLimit As System.Windows.Forms.Label
    Friend WithEvents LabelShowTimeout As System.Windows.Forms.Label
    Friend WithEvents NumericUpShowTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents checkBoxHighlight As System.Windows.Forms.CheckBox

End Class
