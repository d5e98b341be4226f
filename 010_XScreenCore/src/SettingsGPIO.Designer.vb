<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsGPIO
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.groupBoxSettings = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxElementStop = New System.Windows.Forms.CheckBox()
        Me.CheckBoxElementStart = New System.Windows.Forms.CheckBox()
        Me.NumericUpDownElementChannel2 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDownElementChannel1 = New System.Windows.Forms.NumericUpDown()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.TextBoxElementIp = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.LabelAdvantechDevice = New System.Windows.Forms.Label()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.groupBoxSettings.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.NumericUpDownElementChannel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownElementChannel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.GroupBox2)
        Me.groupBoxSettings.Controls.Add(Me.LabelAdvantechDevice)
        Me.groupBoxSettings.Controls.Add(Me.Label77)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(14, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "GPIO Settings"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBoxElementStop)
        Me.GroupBox2.Controls.Add(Me.CheckBoxElementStart)
        Me.GroupBox2.Controls.Add(Me.NumericUpDownElementChannel2)
        Me.GroupBox2.Controls.Add(Me.NumericUpDownElementChannel1)
        Me.GroupBox2.Controls.Add(Me.Label73)
        Me.GroupBox2.Controls.Add(Me.Label74)
        Me.GroupBox2.Controls.Add(Me.TextBoxElementIp)
        Me.GroupBox2.Controls.Add(Me.Label75)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 56)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(367, 147)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Axia Element Console"
        '
        'CheckBoxElementStop
        '
        Me.CheckBoxElementStop.AutoSize = True
        Me.CheckBoxElementStop.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxElementStop.Location = New System.Drawing.Point(9, 121)
        Me.CheckBoxElementStop.Name = "CheckBoxElementStop"
        Me.CheckBoxElementStop.Size = New System.Drawing.Size(161, 18)
        Me.CheckBoxElementStop.TabIndex = 9
        Me.CheckBoxElementStop.Text = "Fader stop button drops call"
        Me.CheckBoxElementStop.UseVisualStyleBackColor = True
        '
        'CheckBoxElementStart
        '
        Me.CheckBoxElementStart.AutoSize = True
        Me.CheckBoxElementStart.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxElementStart.Location = New System.Drawing.Point(9, 98)
        Me.CheckBoxElementStart.Name = "CheckBoxElementStart"
        Me.CheckBoxElementStart.Size = New System.Drawing.Size(202, 18)
        Me.CheckBoxElementStart.TabIndex = 7
        Me.CheckBoxElementStart.Text = "Fader start button answers next call"
        Me.CheckBoxElementStart.UseVisualStyleBackColor = True
        '
        'NumericUpDownElementChannel2
        '
        Me.NumericUpDownElementChannel2.Location = New System.Drawing.Point(149, 72)
        Me.NumericUpDownElementChannel2.Maximum = New Decimal(New Integer() {32000, 0, 0, 0})
        Me.NumericUpDownElementChannel2.Name = "NumericUpDownElementChannel2"
        Me.NumericUpDownElementChannel2.Size = New System.Drawing.Size(100, 20)
        Me.NumericUpDownElementChannel2.TabIndex = 8
        '
        'NumericUpDownElementChannel1
        '
        Me.NumericUpDownElementChannel1.Location = New System.Drawing.Point(149, 46)
        Me.NumericUpDownElementChannel1.Maximum = New Decimal(New Integer() {32000, 0, 0, 0})
        Me.NumericUpDownElementChannel1.Name = "NumericUpDownElementChannel1"
        Me.NumericUpDownElementChannel1.Size = New System.Drawing.Size(100, 20)
        Me.NumericUpDownElementChannel1.TabIndex = 7
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label73.Location = New System.Drawing.Point(6, 74)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(91, 14)
        Me.Label73.TabIndex = 6
        Me.Label73.Text = "Device 2 Channel"
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label74.Location = New System.Drawing.Point(6, 22)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(58, 14)
        Me.Label74.TabIndex = 0
        Me.Label74.Text = "IP address"
        '
        'TextBoxElementIp
        '
        Me.TextBoxElementIp.Location = New System.Drawing.Point(149, 19)
        Me.TextBoxElementIp.Name = "TextBoxElementIp"
        Me.TextBoxElementIp.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxElementIp.TabIndex = 1
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label75.Location = New System.Drawing.Point(6, 48)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(91, 14)
        Me.Label75.TabIndex = 4
        Me.Label75.Text = "Device 1 Channel"
        '
        'LabelAdvantechDevice
        '
        Me.LabelAdvantechDevice.AutoSize = True
        Me.LabelAdvantechDevice.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelAdvantechDevice.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelAdvantechDevice.Location = New System.Drawing.Point(153, 28)
        Me.LabelAdvantechDevice.Name = "LabelAdvantechDevice"
        Me.LabelAdvantechDevice.Size = New System.Drawing.Size(54, 14)
        Me.LabelAdvantechDevice.TabIndex = 8
        Me.LabelAdvantechDevice.Text = "Not found"
        '
        'Label77
        '
        Me.Label77.AutoSize = True
        Me.Label77.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label77.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label77.Location = New System.Drawing.Point(13, 28)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(95, 14)
        Me.Label77.TabIndex = 7
        Me.Label77.Text = "Advantech device"
        '
        'SettingsGPIO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsGPIO"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.NumericUpDownElementChannel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownElementChannel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxElementStop As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxElementStart As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDownElementChannel2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownElementChannel1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents TextBoxElementIp As System.Windows.Forms.TextBox
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents LabelAdvantechDevice As System.Windows.Forms.Label
    Friend WithEvents Label77 As System.Windows.Forms.Label

End Class
