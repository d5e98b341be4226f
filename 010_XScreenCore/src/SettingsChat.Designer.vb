<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsChat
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
        Me.Label72 = New System.Windows.Forms.Label()
        Me.TextBoxChatName = New System.Windows.Forms.TextBox()
        Me.textChatCountdownInterval = New System.Windows.Forms.TextBox()
        Me.labelChatCountdownInterval = New System.Windows.Forms.Label()
        Me.groupBoxSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.labelChatCountdownInterval)
        Me.groupBoxSettings.Controls.Add(Me.textChatCountdownInterval)
        Me.groupBoxSettings.Controls.Add(Me.Label72)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxChatName)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Chat Settings"
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label72.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label72.Location = New System.Drawing.Point(7, 33)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(58, 14)
        Me.Label72.TabIndex = 4
        Me.Label72.Text = "Chat name"
        '
        'TextBoxChatName
        '
        Me.TextBoxChatName.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxChatName.Location = New System.Drawing.Point(136, 30)
        Me.TextBoxChatName.Name = "TextBoxChatName"
        Me.TextBoxChatName.Size = New System.Drawing.Size(242, 20)
        Me.TextBoxChatName.TabIndex = 5
        '
        'textChatCountdownInterval
        '
        Me.textChatCountdownInterval.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.textChatCountdownInterval.Location = New System.Drawing.Point(136, 66)
        Me.textChatCountdownInterval.Name = "textChatCountdownInterval"
        Me.textChatCountdownInterval.Size = New System.Drawing.Size(242, 20)
        Me.textChatCountdownInterval.TabIndex = 6
        '
        'labelChatCountdownInterval
        '
        Me.labelChatCountdownInterval.AutoSize = True
        Me.labelChatCountdownInterval.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelChatCountdownInterval.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelChatCountdownInterval.Location = New System.Drawing.Point(7, 72)
        Me.labelChatCountdownInterval.Name = "labelChatCountdownInterval"
        Me.labelChatCountdownInterval.Size = New System.Drawing.Size(123, 14)
        Me.labelChatCountdownInterval.TabIndex = 7
        Me.labelChatCountdownInterval.Text = "Auto coundown interval"
        '
        'SettingsChat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsChat"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents TextBoxChatName As System.Windows.Forms.TextBox
    Friend WithEvents labelChatCountdownInterval As System.Windows.Forms.Label
    Friend WithEvents textChatCountdownInterval As System.Windows.Forms.TextBox
End Class
