<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsNx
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
        Me.groupBoxNx = New System.Windows.Forms.GroupBox
        Me.labelNxPwd = New System.Windows.Forms.Label
        Me.textBoxNxPwd = New System.Windows.Forms.TextBox
        Me.groupBoxDirectors = New System.Windows.Forms.GroupBox
        Me.labelCurrentDefaultDirector = New System.Windows.Forms.Label
        Me.comboBoxDefaultDirector = New System.Windows.Forms.ComboBox
        Me.checkBoxPromptDirector = New System.Windows.Forms.CheckBox
        Me.groupBoxShows = New System.Windows.Forms.GroupBox
        Me.labelCurrentDefaultShow = New System.Windows.Forms.Label
        Me.comboBoxDefaultShow = New System.Windows.Forms.ComboBox
        Me.checkBoxPromptShow = New System.Windows.Forms.CheckBox
        Me.GroupBoxOther = New System.Windows.Forms.GroupBox
        Me.LabelOutboundDialPrefix = New System.Windows.Forms.Label
        Me.TextBoxOutboundDialPrefix = New System.Windows.Forms.TextBox
        Me.Label66 = New System.Windows.Forms.Label
        Me.LabelDialPrefixCharLength = New System.Windows.Forms.Label
        Me.NumericUpDownDialPrefixCharLength = New System.Windows.Forms.NumericUpDown
        Me.LabelDialDelay = New System.Windows.Forms.Label
        Me.NumericUpDownDialDelay = New System.Windows.Forms.NumericUpDown
        Me.groupBoxNx.SuspendLayout()
        Me.groupBoxDirectors.SuspendLayout()
        Me.groupBoxShows.SuspendLayout()
        Me.GroupBoxOther.SuspendLayout()
        CType(Me.NumericUpDownDialPrefixCharLength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownDialDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxNx
        '
        Me.groupBoxNx.Controls.Add(Me.labelNxPwd)
        Me.groupBoxNx.Controls.Add(Me.textBoxNxPwd)
        Me.groupBoxNx.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.groupBoxNx.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxNx.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxNx.Name = "groupBoxNx"
        Me.groupBoxNx.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxNx.Size = New System.Drawing.Size(394, 42)
        Me.groupBoxNx.TabIndex = 11
        Me.groupBoxNx.TabStop = False
        Me.groupBoxNx.Text = "Nx Password"
        '
        'labelNxPwd
        '
        Me.labelNxPwd.AutoSize = True
        Me.labelNxPwd.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelNxPwd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelNxPwd.Location = New System.Drawing.Point(115, 17)
        Me.labelNxPwd.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelNxPwd.Name = "labelNxPwd"
        Me.labelNxPwd.Size = New System.Drawing.Size(60, 14)
        Me.labelNxPwd.TabIndex = 14
        Me.labelNxPwd.Text = "Password:"
        '
        'textBoxNxPwd
        '
        Me.textBoxNxPwd.Location = New System.Drawing.Point(183, 14)
        Me.textBoxNxPwd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.textBoxNxPwd.Name = "textBoxNxPwd"
        Me.textBoxNxPwd.Size = New System.Drawing.Size(203, 20)
        Me.textBoxNxPwd.TabIndex = 1
        '
        'groupBoxDirectors
        '
        Me.groupBoxDirectors.Controls.Add(Me.labelCurrentDefaultDirector)
        Me.groupBoxDirectors.Controls.Add(Me.comboBoxDefaultDirector)
        Me.groupBoxDirectors.Controls.Add(Me.checkBoxPromptDirector)
        Me.groupBoxDirectors.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.groupBoxDirectors.Location = New System.Drawing.Point(13, 144)
        Me.groupBoxDirectors.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxDirectors.Name = "groupBoxDirectors"
        Me.groupBoxDirectors.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxDirectors.Size = New System.Drawing.Size(394, 79)
        Me.groupBoxDirectors.TabIndex = 13
        Me.groupBoxDirectors.TabStop = False
        Me.groupBoxDirectors.Text = "Directors"
        '
        'labelCurrentDefaultDirector
        '
        Me.labelCurrentDefaultDirector.AutoSize = True
        Me.labelCurrentDefaultDirector.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelCurrentDefaultDirector.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelCurrentDefaultDirector.Location = New System.Drawing.Point(53, 18)
        Me.labelCurrentDefaultDirector.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelCurrentDefaultDirector.Name = "labelCurrentDefaultDirector"
        Me.labelCurrentDefaultDirector.Size = New System.Drawing.Size(122, 14)
        Me.labelCurrentDefaultDirector.TabIndex = 14
        Me.labelCurrentDefaultDirector.Text = "Current default director:"
        '
        'comboBoxDefaultDirector
        '
        Me.comboBoxDefaultDirector.FormattingEnabled = True
        Me.comboBoxDefaultDirector.Location = New System.Drawing.Point(183, 15)
        Me.comboBoxDefaultDirector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboBoxDefaultDirector.Name = "comboBoxDefaultDirector"
        Me.comboBoxDefaultDirector.Size = New System.Drawing.Size(203, 22)
        Me.comboBoxDefaultDirector.TabIndex = 4
        '
        'checkBoxPromptDirector
        '
        Me.checkBoxPromptDirector.AutoSize = True
        Me.checkBoxPromptDirector.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxPromptDirector.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.checkBoxPromptDirector.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.checkBoxPromptDirector.Location = New System.Drawing.Point(125, 47)
        Me.checkBoxPromptDirector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.checkBoxPromptDirector.Name = "checkBoxPromptDirector"
        Me.checkBoxPromptDirector.Size = New System.Drawing.Size(261, 18)
        Me.checkBoxPromptDirector.TabIndex = 5
        Me.checkBoxPromptDirector.Text = "Prompt for desktop director selection on startup?"
        Me.checkBoxPromptDirector.UseVisualStyleBackColor = True
        '
        'groupBoxShows
        '
        Me.groupBoxShows.Controls.Add(Me.labelCurrentDefaultShow)
        Me.groupBoxShows.Controls.Add(Me.comboBoxDefaultShow)
        Me.groupBoxShows.Controls.Add(Me.checkBoxPromptShow)
        Me.groupBoxShows.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.groupBoxShows.Location = New System.Drawing.Point(13, 57)
        Me.groupBoxShows.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxShows.Name = "groupBoxShows"
        Me.groupBoxShows.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxShows.Size = New System.Drawing.Size(394, 79)
        Me.groupBoxShows.TabIndex = 12
        Me.groupBoxShows.TabStop = False
        Me.groupBoxShows.Text = "Shows"
        '
        'labelCurrentDefaultShow
        '
        Me.labelCurrentDefaultShow.AutoSize = True
        Me.labelCurrentDefaultShow.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelCurrentDefaultShow.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelCurrentDefaultShow.Location = New System.Drawing.Point(62, 21)
        Me.labelCurrentDefaultShow.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelCurrentDefaultShow.Name = "labelCurrentDefaultShow"
        Me.labelCurrentDefaultShow.Size = New System.Drawing.Size(113, 14)
        Me.labelCurrentDefaultShow.TabIndex = 11
        Me.labelCurrentDefaultShow.Text = "Current default show:"
        '
        'comboBoxDefaultShow
        '
        Me.comboBoxDefaultShow.FormattingEnabled = True
        Me.comboBoxDefaultShow.Location = New System.Drawing.Point(183, 18)
        Me.comboBoxDefaultShow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboBoxDefaultShow.Name = "comboBoxDefaultShow"
        Me.comboBoxDefaultShow.Size = New System.Drawing.Size(203, 22)
        Me.comboBoxDefaultShow.TabIndex = 2
        '
        'checkBoxPromptShow
        '
        Me.checkBoxPromptShow.AutoSize = True
        Me.checkBoxPromptShow.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxPromptShow.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.checkBoxPromptShow.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.checkBoxPromptShow.Location = New System.Drawing.Point(175, 51)
        Me.checkBoxPromptShow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.checkBoxPromptShow.Name = "checkBoxPromptShow"
        Me.checkBoxPromptShow.Size = New System.Drawing.Size(211, 18)
        Me.checkBoxPromptShow.TabIndex = 3
        Me.checkBoxPromptShow.Text = "Prompt for show selection on startup?"
        Me.checkBoxPromptShow.UseVisualStyleBackColor = True
        '
        'GroupBoxOther
        '
        Me.GroupBoxOther.Controls.Add(Me.LabelDialDelay)
        Me.GroupBoxOther.Controls.Add(Me.NumericUpDownDialDelay)
        Me.GroupBoxOther.Controls.Add(Me.Label66)
        Me.GroupBoxOther.Controls.Add(Me.LabelDialPrefixCharLength)
        Me.GroupBoxOther.Controls.Add(Me.NumericUpDownDialPrefixCharLength)
        Me.GroupBoxOther.Controls.Add(Me.LabelOutboundDialPrefix)
        Me.GroupBoxOther.Controls.Add(Me.TextBoxOutboundDialPrefix)
        Me.GroupBoxOther.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxOther.Location = New System.Drawing.Point(13, 233)
        Me.GroupBoxOther.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxOther.Name = "GroupBoxOther"
        Me.GroupBoxOther.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxOther.Size = New System.Drawing.Size(394, 112)
        Me.GroupBoxOther.TabIndex = 14
        Me.GroupBoxOther.TabStop = False
        Me.GroupBoxOther.Text = "Other"
        '
        'LabelOutboundDialPrefix
        '
        Me.LabelOutboundDialPrefix.AutoSize = True
        Me.LabelOutboundDialPrefix.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelOutboundDialPrefix.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelOutboundDialPrefix.Location = New System.Drawing.Point(68, 18)
        Me.LabelOutboundDialPrefix.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelOutboundDialPrefix.Name = "LabelOutboundDialPrefix"
        Me.LabelOutboundDialPrefix.Size = New System.Drawing.Size(107, 14)
        Me.LabelOutboundDialPrefix.TabIndex = 16
        Me.LabelOutboundDialPrefix.Text = "Outbound dial prefix:"
        '
        'TextBoxOutboundDialPrefix
        '
        Me.TextBoxOutboundDialPrefix.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxOutboundDialPrefix.Location = New System.Drawing.Point(184, 15)
        Me.TextBoxOutboundDialPrefix.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBoxOutboundDialPrefix.MaxLength = 5
        Me.TextBoxOutboundDialPrefix.Name = "TextBoxOutboundDialPrefix"
        Me.TextBoxOutboundDialPrefix.Size = New System.Drawing.Size(55, 20)
        Me.TextBoxOutboundDialPrefix.TabIndex = 6
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label66.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label66.Location = New System.Drawing.Point(227, 45)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(159, 14)
        Me.Label66.TabIndex = 19
        Me.Label66.Text = "digits in length (0 = all numbers)"
        '
        'LabelDialPrefixCharLength
        '
        Me.LabelDialPrefixCharLength.AutoSize = True
        Me.LabelDialPrefixCharLength.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelDialPrefixCharLength.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDialPrefixCharLength.Location = New System.Drawing.Point(5, 45)
        Me.LabelDialPrefixCharLength.Name = "LabelDialPrefixCharLength"
        Me.LabelDialPrefixCharLength.Size = New System.Drawing.Size(170, 14)
        Me.LabelDialPrefixCharLength.TabIndex = 17
        Me.LabelDialPrefixCharLength.Text = "Apply dial prefix to numbers over:"
        '
        'NumericUpDownDialPrefixCharLength
        '
        Me.NumericUpDownDialPrefixCharLength.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownDialPrefixCharLength.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownDialPrefixCharLength.Location = New System.Drawing.Point(184, 43)
        Me.NumericUpDownDialPrefixCharLength.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.NumericUpDownDialPrefixCharLength.Name = "NumericUpDownDialPrefixCharLength"
        Me.NumericUpDownDialPrefixCharLength.Size = New System.Drawing.Size(37, 20)
        Me.NumericUpDownDialPrefixCharLength.TabIndex = 7
        '
        'LabelDialDelay
        '
        Me.LabelDialDelay.AutoSize = True
        Me.LabelDialDelay.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelDialDelay.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDialDelay.Location = New System.Drawing.Point(47, 71)
        Me.LabelDialDelay.Name = "LabelDialDelay"
        Me.LabelDialDelay.Size = New System.Drawing.Size(128, 14)
        Me.LabelDialDelay.TabIndex = 20
        Me.LabelDialDelay.Text = "Dial delay pause (in ms.):"
        '
        'NumericUpDownDialDelay
        '
        Me.NumericUpDownDialDelay.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownDialDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownDialDelay.Location = New System.Drawing.Point(184, 69)
        Me.NumericUpDownDialDelay.Maximum = New Decimal(New Integer() {4000, 0, 0, 0})
        Me.NumericUpDownDialDelay.Name = "NumericUpDownDialDelay"
        Me.NumericUpDownDialDelay.Size = New System.Drawing.Size(55, 20)
        Me.NumericUpDownDialDelay.TabIndex = 8
        '
        'SettingsNx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBoxOther)
        Me.Controls.Add(Me.groupBoxNx)
        Me.Controls.Add(Me.groupBoxDirectors)
        Me.Controls.Add(Me.groupBoxShows)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsNx"
        Me.Size = New System.Drawing.Size(421, 350)
        Me.groupBoxNx.ResumeLayout(False)
        Me.groupBoxNx.PerformLayout()
        Me.groupBoxDirectors.ResumeLayout(False)
        Me.groupBoxDirectors.PerformLayout()
        Me.groupBoxShows.ResumeLayout(False)
        Me.groupBoxShows.PerformLayout()
        Me.GroupBoxOther.ResumeLayout(False)
        Me.GroupBoxOther.PerformLayout()
        CType(Me.NumericUpDownDialPrefixCharLength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownDialDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxNx As System.Windows.Forms.GroupBox
    Friend WithEvents labelNxPwd As System.Windows.Forms.Label
    Friend WithEvents textBoxNxPwd As System.Windows.Forms.TextBox
    Friend WithEvents groupBoxDirectors As System.Windows.Forms.GroupBox
    Friend WithEvents labelCurrentDefaultDirector As System.Windows.Forms.Label
    Friend WithEvents comboBoxDefaultDirector As System.Windows.Forms.ComboBox
    Friend WithEvents checkBoxPromptDirector As System.Windows.Forms.CheckBox
    Friend WithEvents groupBoxShows As System.Windows.Forms.GroupBox
    Friend WithEvents labelCurrentDefaultShow As System.Windows.Forms.Label
    Friend WithEvents comboBoxDefaultShow As System.Windows.Forms.ComboBox
    Friend WithEvents checkBoxPromptShow As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxOther As System.Windows.Forms.GroupBox
    Friend WithEvents LabelOutboundDialPrefix As System.Windows.Forms.Label
    Friend WithEvents TextBoxOutboundDialPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents LabelDialPrefixCharLength As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownDialPrefixCharLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelDialDelay As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownDialDelay As System.Windows.Forms.NumericUpDown

End Class
