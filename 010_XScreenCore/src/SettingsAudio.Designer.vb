<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsAudio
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
        Me.groupBoxSettings = New System.Windows.Forms.GroupBox
        Me.Label47 = New System.Windows.Forms.Label
        Me.NumericUpDownWaveInMaxBuffers = New System.Windows.Forms.NumericUpDown
        Me.Label48 = New System.Windows.Forms.Label
        Me.NumericUpDownWaveOutPrequeue = New System.Windows.Forms.NumericUpDown
        Me.Label49 = New System.Windows.Forms.Label
        Me.NumericUpDownWaveInPrefetch = New System.Windows.Forms.NumericUpDown
        Me.Label50 = New System.Windows.Forms.Label
        Me.NumericUpDownWaveOutBuffer = New System.Windows.Forms.NumericUpDown
        Me.Label51 = New System.Windows.Forms.Label
        Me.NumericUpDownWaveInBuffer = New System.Windows.Forms.NumericUpDown
        Me.Label52 = New System.Windows.Forms.Label
        Me.ComboBoxPayload = New System.Windows.Forms.ComboBox
        Me.Label53 = New System.Windows.Forms.Label
        Me.ComboBoxPacketSize = New System.Windows.Forms.ComboBox
        Me.Label54 = New System.Windows.Forms.Label
        Me.NumericUpDownLowPort = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDownHighPort = New System.Windows.Forms.NumericUpDown
        Me.groupBoxSettings.SuspendLayout()
        CType(Me.NumericUpDownWaveInMaxBuffers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownWaveOutPrequeue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownWaveInPrefetch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownWaveOutBuffer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownWaveInBuffer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownLowPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownHighPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.Label47)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownWaveInMaxBuffers)
        Me.groupBoxSettings.Controls.Add(Me.Label48)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownWaveOutPrequeue)
        Me.groupBoxSettings.Controls.Add(Me.Label49)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownWaveInPrefetch)
        Me.groupBoxSettings.Controls.Add(Me.Label50)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownWaveOutBuffer)
        Me.groupBoxSettings.Controls.Add(Me.Label51)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownWaveInBuffer)
        Me.groupBoxSettings.Controls.Add(Me.Label52)
        Me.groupBoxSettings.Controls.Add(Me.ComboBoxPayload)
        Me.groupBoxSettings.Controls.Add(Me.Label53)
        Me.groupBoxSettings.Controls.Add(Me.ComboBoxPacketSize)
        Me.groupBoxSettings.Controls.Add(Me.Label54)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownLowPort)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownHighPort)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Audio Settings"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label47.Location = New System.Drawing.Point(7, 159)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(147, 14)
        Me.Label47.TabIndex = 51
        Me.Label47.Text = "Wave Input maximum buffers"
        '
        'NumericUpDownWaveInMaxBuffers
        '
        Me.NumericUpDownWaveInMaxBuffers.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownWaveInMaxBuffers.Location = New System.Drawing.Point(229, 157)
        Me.NumericUpDownWaveInMaxBuffers.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumericUpDownWaveInMaxBuffers.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownWaveInMaxBuffers.Name = "NumericUpDownWaveInMaxBuffers"
        Me.NumericUpDownWaveInMaxBuffers.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownWaveInMaxBuffers.TabIndex = 50
        Me.NumericUpDownWaveInMaxBuffers.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label48.Location = New System.Drawing.Point(7, 211)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(198, 14)
        Me.Label48.TabIndex = 49
        Me.Label48.Text = "Wave output prequeue buffer size (ms)"
        '
        'NumericUpDownWaveOutPrequeue
        '
        Me.NumericUpDownWaveOutPrequeue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownWaveOutPrequeue.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveOutPrequeue.Location = New System.Drawing.Point(229, 209)
        Me.NumericUpDownWaveOutPrequeue.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownWaveOutPrequeue.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveOutPrequeue.Name = "NumericUpDownWaveOutPrequeue"
        Me.NumericUpDownWaveOutPrequeue.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownWaveOutPrequeue.TabIndex = 48
        Me.NumericUpDownWaveOutPrequeue.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label49.Location = New System.Drawing.Point(7, 133)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(153, 14)
        Me.Label49.TabIndex = 47
        Me.Label49.Text = "Wave Input prefetch size (ms)"
        '
        'NumericUpDownWaveInPrefetch
        '
        Me.NumericUpDownWaveInPrefetch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownWaveInPrefetch.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveInPrefetch.Location = New System.Drawing.Point(229, 131)
        Me.NumericUpDownWaveInPrefetch.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownWaveInPrefetch.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveInPrefetch.Name = "NumericUpDownWaveInPrefetch"
        Me.NumericUpDownWaveInPrefetch.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownWaveInPrefetch.TabIndex = 40
        Me.NumericUpDownWaveInPrefetch.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label50.Location = New System.Drawing.Point(7, 185)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(172, 14)
        Me.Label50.TabIndex = 46
        Me.Label50.Text = "Wave output max buffer size (ms)"
        '
        'NumericUpDownWaveOutBuffer
        '
        Me.NumericUpDownWaveOutBuffer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownWaveOutBuffer.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveOutBuffer.Location = New System.Drawing.Point(229, 183)
        Me.NumericUpDownWaveOutBuffer.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownWaveOutBuffer.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveOutBuffer.Name = "NumericUpDownWaveOutBuffer"
        Me.NumericUpDownWaveOutBuffer.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownWaveOutBuffer.TabIndex = 41
        Me.NumericUpDownWaveOutBuffer.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label51.Location = New System.Drawing.Point(7, 107)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(161, 14)
        Me.Label51.TabIndex = 45
        Me.Label51.Text = "Wave Input min buffer size (ms)"
        '
        'NumericUpDownWaveInBuffer
        '
        Me.NumericUpDownWaveInBuffer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownWaveInBuffer.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveInBuffer.Location = New System.Drawing.Point(229, 105)
        Me.NumericUpDownWaveInBuffer.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownWaveInBuffer.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownWaveInBuffer.Name = "NumericUpDownWaveInBuffer"
        Me.NumericUpDownWaveInBuffer.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownWaveInBuffer.TabIndex = 39
        Me.NumericUpDownWaveInBuffer.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label52.Location = New System.Drawing.Point(7, 81)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(88, 14)
        Me.Label52.TabIndex = 44
        Me.Label52.Text = "Audio port range"
        '
        'ComboBoxPayload
        '
        Me.ComboBoxPayload.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPayload.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxPayload.FormattingEnabled = True
        Me.ComboBoxPayload.Items.AddRange(New Object() {"aLaw", "uLaw"})
        Me.ComboBoxPayload.Location = New System.Drawing.Point(229, 25)
        Me.ComboBoxPayload.Name = "ComboBoxPayload"
        Me.ComboBoxPayload.Size = New System.Drawing.Size(148, 22)
        Me.ComboBoxPayload.TabIndex = 35
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label53.Location = New System.Drawing.Point(7, 55)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(90, 14)
        Me.Label53.TabIndex = 43
        Me.Label53.Text = "Send packet size"
        '
        'ComboBoxPacketSize
        '
        Me.ComboBoxPacketSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPacketSize.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxPacketSize.FormattingEnabled = True
        Me.ComboBoxPacketSize.Items.AddRange(New Object() {"20", "30", "40", "50", "60"})
        Me.ComboBoxPacketSize.Location = New System.Drawing.Point(229, 52)
        Me.ComboBoxPacketSize.Name = "ComboBoxPacketSize"
        Me.ComboBoxPacketSize.Size = New System.Drawing.Size(148, 22)
        Me.ComboBoxPacketSize.TabIndex = 36
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label54.Location = New System.Drawing.Point(7, 28)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(104, 14)
        Me.Label54.TabIndex = 42
        Me.Label54.Text = "Default audio format"
        '
        'NumericUpDownLowPort
        '
        Me.NumericUpDownLowPort.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownLowPort.Location = New System.Drawing.Point(229, 79)
        Me.NumericUpDownLowPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NumericUpDownLowPort.Minimum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.NumericUpDownLowPort.Name = "NumericUpDownLowPort"
        Me.NumericUpDownLowPort.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownLowPort.TabIndex = 37
        Me.NumericUpDownLowPort.Value = New Decimal(New Integer() {5070, 0, 0, 0})
        '
        'NumericUpDownHighPort
        '
        Me.NumericUpDownHighPort.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownHighPort.Location = New System.Drawing.Point(306, 79)
        Me.NumericUpDownHighPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NumericUpDownHighPort.Minimum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.NumericUpDownHighPort.Name = "NumericUpDownHighPort"
        Me.NumericUpDownHighPort.Size = New System.Drawing.Size(71, 20)
        Me.NumericUpDownHighPort.TabIndex = 38
        Me.NumericUpDownHighPort.Value = New Decimal(New Integer() {5099, 0, 0, 0})
        '
        'SettingsAudio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsAudio"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        CType(Me.NumericUpDownWaveInMaxBuffers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownWaveOutPrequeue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownWaveInPrefetch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownWaveOutBuffer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownWaveInBuffer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownLowPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownHighPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownWaveInMaxBuffers As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownWaveOutPrequeue As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownWaveInPrefetch As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownWaveOutBuffer As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownWaveInBuffer As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPayload As System.Windows.Forms.ComboBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPacketSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownLowPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownHighPort As System.Windows.Forms.NumericUpDown

End Class
