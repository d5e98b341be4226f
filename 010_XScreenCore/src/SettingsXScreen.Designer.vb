<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SettingsXScreen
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
        Me.GroupBoxCallProvider = New System.Windows.Forms.GroupBox
        Me.TextBoxCallProviderIP = New System.Windows.Forms.TextBox
        Me.LabelCallProvider = New System.Windows.Forms.Label
        Me.ComboBoxCallProvider = New System.Windows.Forms.ComboBox
        Me.labeliQPwd = New System.Windows.Forms.Label
        Me.textPassword = New System.Windows.Forms.TextBox
        Me.GroupBoxOther = New System.Windows.Forms.GroupBox
        Me.LabelDialDelay = New System.Windows.Forms.Label
        Me.NumericUpDownDialDelay = New System.Windows.Forms.NumericUpDown
        Me.Label66 = New System.Windows.Forms.Label
        Me.LabelDialPrefixCharLength = New System.Windows.Forms.Label
        Me.NumericUpDownDialPrefixCharLength = New System.Windows.Forms.NumericUpDown
        Me.LabelOutboundDialPrefix = New System.Windows.Forms.Label
        Me.TextBoxOutboundDialPrefix = New System.Windows.Forms.TextBox
        Me.GroupBoxStartupConfig = New System.Windows.Forms.GroupBox
        Me.LabelDefaultMode = New System.Windows.Forms.Label
        Me.comboBoxDeviceMode = New System.Windows.Forms.ComboBox
        Me.checkBoxPromptDeviceMode = New System.Windows.Forms.CheckBox
        Me.labelCurrentDefaultDirector = New System.Windows.Forms.Label
        Me.comboBoxDefaultDirector = New System.Windows.Forms.ComboBox
        Me.checkBoxPromptDirector = New System.Windows.Forms.CheckBox
        Me.labelCurrentDefaultShow = New System.Windows.Forms.Label
        Me.comboBoxDefaultShow = New System.Windows.Forms.ComboBox
        Me.checkBoxPromptShow = New System.Windows.Forms.CheckBox
        Me.labelCurrentDefaultStudio = New System.Windows.Forms.Label
        Me.comboBoxDefaultStudio = New System.Windows.Forms.ComboBox
        Me.checkBoxPromptStudio = New System.Windows.Forms.CheckBox
        Me.GroupBoxVoIP = New System.Windows.Forms.GroupBox
        Me.LabelVOIPOut = New System.Windows.Forms.Label
        Me.ComboBoxVOIPOut = New System.Windows.Forms.ComboBox
        Me.LabelVOIPIn = New System.Windows.Forms.Label
        Me.ComboBoxVOIPIn = New System.Windows.Forms.ComboBox
        Me.CheckBoxVoipEnabled = New System.Windows.Forms.CheckBox
        Me.groupVSet = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextVSetIPAddress = New System.Windows.Forms.TextBox
        Me.GroupBoxCallProvider.SuspendLayout()
        Me.GroupBoxOther.SuspendLayout()
        CType(Me.NumericUpDownDialDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownDialPrefixCharLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxStartupConfig.SuspendLayout()
        Me.GroupBoxVoIP.SuspendLayout()
        Me.groupVSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxCallProvider
        '
        Me.GroupBoxCallProvider.Controls.Add(Me.TextBoxCallProviderIP)
        Me.GroupBoxCallProvider.Controls.Add(Me.LabelCallProvider)
        Me.GroupBoxCallProvider.Controls.Add(Me.ComboBoxCallProvider)
        Me.GroupBoxCallProvider.Controls.Add(Me.labeliQPwd)
        Me.GroupBoxCallProvider.Controls.Add(Me.textPassword)
        Me.GroupBoxCallProvider.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxCallProvider.Location = New System.Drawing.Point(13, 5)
        Me.GroupBoxCallProvider.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxCallProvider.Name = "GroupBoxCallProvider"
        Me.GroupBoxCallProvider.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxCallProvider.Size = New System.Drawing.Size(394, 55)
        Me.GroupBoxCallProvider.TabIndex = 1
        Me.GroupBoxCallProvider.TabStop = False
        Me.GroupBoxCallProvider.Text = "Call Provider"
        '
        'TextBoxCallProviderIP
        '
        Me.TextBoxCallProviderIP.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxCallProviderIP.Location = New System.Drawing.Point(238, 10)
        Me.TextBoxCallProviderIP.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBoxCallProviderIP.Name = "TextBoxCallProviderIP"
        Me.TextBoxCallProviderIP.Size = New System.Drawing.Size(148, 20)
        Me.TextBoxCallProviderIP.TabIndex = 1
        '
        'LabelCallProvider
        '
        Me.LabelCallProvider.AutoSize = True
        Me.LabelCallProvider.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelCallProvider.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelCallProvider.Location = New System.Drawing.Point(54, 13)
        Me.LabelCallProvider.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelCallProvider.Name = "LabelCallProvider"
        Me.LabelCallProvider.Size = New System.Drawing.Size(120, 14)
        Me.LabelCallProvider.TabIndex = 28
        Me.LabelCallProvider.Text = "Select Call Provider / IP:"
        '
        'ComboBoxCallProvider
        '
        Me.ComboBoxCallProvider.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxCallProvider.FormattingEnabled = True
        Me.ComboBoxCallProvider.Location = New System.Drawing.Point(183, 10)
        Me.ComboBoxCallProvider.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComboBoxCallProvider.Name = "ComboBoxCallProvider"
        Me.ComboBoxCallProvider.Size = New System.Drawing.Size(50, 22)
        Me.ComboBoxCallProvider.TabIndex = 0
        '
        'labeliQPwd
        '
        Me.labeliQPwd.AutoSize = True
        Me.labeliQPwd.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labeliQPwd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labeliQPwd.Location = New System.Drawing.Point(114, 36)
        Me.labeliQPwd.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labeliQPwd.Name = "labeliQPwd"
        Me.labeliQPwd.Size = New System.Drawing.Size(60, 14)
        Me.labeliQPwd.TabIndex = 14
        Me.labeliQPwd.Text = "Password:"
        '
        'textPassword
        '
        Me.textPassword.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textPassword.Location = New System.Drawing.Point(183, 32)
        Me.textPassword.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.textPassword.Name = "textPassword"
        Me.textPassword.Size = New System.Drawing.Size(203, 20)
        Me.textPassword.TabIndex = 2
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
        Me.GroupBoxOther.Location = New System.Drawing.Point(13, 176)
        Me.GroupBoxOther.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxOther.Name = "GroupBoxOther"
        Me.GroupBoxOther.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxOther.Size = New System.Drawing.Size(394, 86)
        Me.GroupBoxOther.TabIndex = 9
        Me.GroupBoxOther.TabStop = False
        Me.GroupBoxOther.Text = "Other"
        '
        'LabelDialDelay
        '
        Me.LabelDialDelay.AutoSize = True
        Me.LabelDialDelay.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelDialDelay.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDialDelay.Location = New System.Drawing.Point(46, 65)
        Me.LabelDialDelay.Name = "LabelDialDelay"
        Me.LabelDialDelay.Size = New System.Drawing.Size(128, 14)
        Me.LabelDialDelay.TabIndex = 22
        Me.LabelDialDelay.Text = "Dial delay pause (in ms.):"
        '
        'NumericUpDownDialDelay
        '
        Me.NumericUpDownDialDelay.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownDialDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownDialDelay.Location = New System.Drawing.Point(183, 63)
        Me.NumericUpDownDialDelay.Maximum = New Decimal(New Integer() {4000, 0, 0, 0})
        Me.NumericUpDownDialDelay.Name = "NumericUpDownDialDelay"
        Me.NumericUpDownDialDelay.Size = New System.Drawing.Size(55, 20)
        Me.NumericUpDownDialDelay.TabIndex = 21
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label66.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label66.Location = New System.Drawing.Point(227, 40)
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
        Me.LabelDialPrefixCharLength.Location = New System.Drawing.Point(4, 40)
        Me.LabelDialPrefixCharLength.Name = "LabelDialPrefixCharLength"
        Me.LabelDialPrefixCharLength.Size = New System.Drawing.Size(170, 14)
        Me.LabelDialPrefixCharLength.TabIndex = 17
        Me.LabelDialPrefixCharLength.Text = "Apply dial prefix to numbers over:"
        '
        'NumericUpDownDialPrefixCharLength
        '
        Me.NumericUpDownDialPrefixCharLength.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.NumericUpDownDialPrefixCharLength.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownDialPrefixCharLength.Location = New System.Drawing.Point(183, 38)
        Me.NumericUpDownDialPrefixCharLength.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.NumericUpDownDialPrefixCharLength.Name = "NumericUpDownDialPrefixCharLength"
        Me.NumericUpDownDialPrefixCharLength.Size = New System.Drawing.Size(40, 20)
        Me.NumericUpDownDialPrefixCharLength.TabIndex = 10
        '
        'LabelOutboundDialPrefix
        '
        Me.LabelOutboundDialPrefix.AutoSize = True
        Me.LabelOutboundDialPrefix.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelOutboundDialPrefix.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelOutboundDialPrefix.Location = New System.Drawing.Point(67, 17)
        Me.LabelOutboundDialPrefix.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelOutboundDialPrefix.Name = "LabelOutboundDialPrefix"
        Me.LabelOutboundDialPrefix.Size = New System.Drawing.Size(107, 14)
        Me.LabelOutboundDialPrefix.TabIndex = 16
        Me.LabelOutboundDialPrefix.Text = "Outbound dial prefix:"
        '
        'TextBoxOutboundDialPrefix
        '
        Me.TextBoxOutboundDialPrefix.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxOutboundDialPrefix.Location = New System.Drawing.Point(183, 14)
        Me.TextBoxOutboundDialPrefix.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBoxOutboundDialPrefix.MaxLength = 5
        Me.TextBoxOutboundDialPrefix.Name = "TextBoxOutboundDialPrefix"
        Me.TextBoxOutboundDialPrefix.Size = New System.Drawing.Size(57, 20)
        Me.TextBoxOutboundDialPrefix.TabIndex = 9
        '
        'GroupBoxStartupConfig
        '
        Me.GroupBoxStartupConfig.Controls.Add(Me.LabelDefaultMode)
        Me.GroupBoxStartupConfig.Controls.Add(Me.comboBoxDeviceMode)
        Me.GroupBoxStartupConfig.Controls.Add(Me.checkBoxPromptDeviceMode)
        Me.GroupBoxStartupConfig.Controls.Add(Me.labelCurrentDefaultDirector)
        Me.GroupBoxStartupConfig.Controls.Add(Me.comboBoxDefaultDirector)
        Me.GroupBoxStartupConfig.Controls.Add(Me.checkBoxPromptDirector)
        Me.GroupBoxStartupConfig.Controls.Add(Me.labelCurrentDefaultShow)
        Me.GroupBoxStartupConfig.Controls.Add(Me.comboBoxDefaultShow)
        Me.GroupBoxStartupConfig.Controls.Add(Me.checkBoxPromptShow)
        Me.GroupBoxStartupConfig.Controls.Add(Me.labelCurrentDefaultStudio)
        Me.GroupBoxStartupConfig.Controls.Add(Me.comboBoxDefaultStudio)
        Me.GroupBoxStartupConfig.Controls.Add(Me.checkBoxPromptStudio)
        Me.GroupBoxStartupConfig.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxStartupConfig.Location = New System.Drawing.Point(13, 57)
        Me.GroupBoxStartupConfig.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxStartupConfig.Name = "GroupBoxStartupConfig"
        Me.GroupBoxStartupConfig.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxStartupConfig.Size = New System.Drawing.Size(394, 119)
        Me.GroupBoxStartupConfig.TabIndex = 11
        Me.GroupBoxStartupConfig.TabStop = False
        Me.GroupBoxStartupConfig.Text = "Startup Configuration"
        '
        'LabelDefaultMode
        '
        Me.LabelDefaultMode.AutoSize = True
        Me.LabelDefaultMode.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelDefaultMode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDefaultMode.Location = New System.Drawing.Point(7, 97)
        Me.LabelDefaultMode.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelDefaultMode.Name = "LabelDefaultMode"
        Me.LabelDefaultMode.Size = New System.Drawing.Size(73, 14)
        Me.LabelDefaultMode.TabIndex = 47
        Me.LabelDefaultMode.Text = "Default Mode:"
        '
        'comboBoxDeviceMode
        '
        Me.comboBoxDeviceMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboBoxDeviceMode.FormattingEnabled = True
        Me.comboBoxDeviceMode.Location = New System.Drawing.Point(94, 94)
        Me.comboBoxDeviceMode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboBoxDeviceMode.Name = "comboBoxDeviceMode"
        Me.comboBoxDeviceMode.Size = New System.Drawing.Size(171, 22)
        Me.comboBoxDeviceMode.TabIndex = 45
        '
        'checkBoxPromptDeviceMode
        '
        Me.checkBoxPromptDeviceMode.AutoSize = True
        Me.checkBoxPromptDeviceMode.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxPromptDeviceMode.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.checkBoxPromptDeviceMode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.checkBoxPromptDeviceMode.Location = New System.Drawing.Point(270, 96)
        Me.checkBoxPromptDeviceMode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.checkBoxPromptDeviceMode.Name = "checkBoxPromptDeviceMode"
        Me.checkBoxPromptDeviceMode.Size = New System.Drawing.Size(117, 18)
        Me.checkBoxPromptDeviceMode.TabIndex = 46
        Me.checkBoxPromptDeviceMode.Text = "Prompt on startup?"
        Me.checkBoxPromptDeviceMode.UseVisualStyleBackColor = True
        '
        'labelCurrentDefaultDirector
        '
        Me.labelCurrentDefaultDirector.AutoSize = True
        Me.labelCurrentDefaultDirector.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelCurrentDefaultDirector.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelCurrentDefaultDirector.Location = New System.Drawing.Point(6, 72)
        Me.labelCurrentDefaultDirector.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelCurrentDefaultDirector.Name = "labelCurrentDefaultDirector"
        Me.labelCurrentDefaultDirector.Size = New System.Drawing.Size(84, 14)
        Me.labelCurrentDefaultDirector.TabIndex = 44
        Me.labelCurrentDefaultDirector.Text = "Default director:"
        '
        'comboBoxDefaultDirector
        '
        Me.comboBoxDefaultDirector.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboBoxDefaultDirector.FormattingEnabled = True
        Me.comboBoxDefaultDirector.Location = New System.Drawing.Point(93, 69)
        Me.comboBoxDefaultDirector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboBoxDefaultDirector.Name = "comboBoxDefaultDirector"
        Me.comboBoxDefaultDirector.Size = New System.Drawing.Size(171, 22)
        Me.comboBoxDefaultDirector.TabIndex = 7
        '
        'checkBoxPromptDirector
        '
        Me.checkBoxPromptDirector.AutoSize = True
        Me.checkBoxPromptDirector.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxPromptDirector.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.checkBoxPromptDirector.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.checkBoxPromptDirector.Location = New System.Drawing.Point(269, 71)
        Me.checkBoxPromptDirector.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.checkBoxPromptDirector.Name = "checkBoxPromptDirector"
        Me.checkBoxPromptDirector.Size = New System.Drawing.Size(117, 18)
        Me.checkBoxPromptDirector.TabIndex = 8
        Me.checkBoxPromptDirector.Text = "Prompt on startup?"
        Me.checkBoxPromptDirector.UseVisualStyleBackColor = True
        '
        'labelCurrentDefaultShow
        '
        Me.labelCurrentDefaultShow.AutoSize = True
        Me.labelCurrentDefaultShow.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelCurrentDefaultShow.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelCurrentDefaultShow.Location = New System.Drawing.Point(6, 48)
        Me.labelCurrentDefaultShow.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelCurrentDefaultShow.Name = "labelCurrentDefaultShow"
        Me.labelCurrentDefaultShow.Size = New System.Drawing.Size(75, 14)
        Me.labelCurrentDefaultShow.TabIndex = 41
        Me.labelCurrentDefaultShow.Text = "Default show:"
        '
        'comboBoxDefaultShow
        '
        Me.comboBoxDefaultShow.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboBoxDefaultShow.FormattingEnabled = True
        Me.comboBoxDefaultShow.Location = New System.Drawing.Point(93, 44)
        Me.comboBoxDefaultShow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboBoxDefaultShow.Name = "comboBoxDefaultShow"
        Me.comboBoxDefaultShow.Size = New System.Drawing.Size(171, 22)
        Me.comboBoxDefaultShow.TabIndex = 5
        '
        'checkBoxPromptShow
        '
        Me.checkBoxPromptShow.AutoSize = True
        Me.checkBoxPromptShow.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxPromptShow.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.checkBoxPromptShow.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.checkBoxPromptShow.Location = New System.Drawing.Point(269, 47)
        Me.checkBoxPromptShow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.checkBoxPromptShow.Name = "checkBoxPromptShow"
        Me.checkBoxPromptShow.Size = New System.Drawing.Size(117, 18)
        Me.checkBoxPromptShow.TabIndex = 6
        Me.checkBoxPromptShow.Text = "Prompt on startup?"
        Me.checkBoxPromptShow.UseVisualStyleBackColor = True
        '
        'labelCurrentDefaultStudio
        '
        Me.labelCurrentDefaultStudio.AutoSize = True
        Me.labelCurrentDefaultStudio.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.labelCurrentDefaultStudio.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.labelCurrentDefaultStudio.Location = New System.Drawing.Point(6, 23)
        Me.labelCurrentDefaultStudio.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.labelCurrentDefaultStudio.Name = "labelCurrentDefaultStudio"
        Me.labelCurrentDefaultStudio.Size = New System.Drawing.Size(76, 14)
        Me.labelCurrentDefaultStudio.TabIndex = 38
        Me.labelCurrentDefaultStudio.Text = "Default studio:"
        '
        'comboBoxDefaultStudio
        '
        Me.comboBoxDefaultStudio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboBoxDefaultStudio.FormattingEnabled = True
        Me.comboBoxDefaultStudio.Location = New System.Drawing.Point(93, 20)
        Me.comboBoxDefaultStudio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.comboBoxDefaultStudio.Name = "comboBoxDefaultStudio"
        Me.comboBoxDefaultStudio.Size = New System.Drawing.Size(171, 22)
        Me.comboBoxDefaultStudio.TabIndex = 3
        '
        'checkBoxPromptStudio
        '
        Me.checkBoxPromptStudio.AutoSize = True
        Me.checkBoxPromptStudio.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxPromptStudio.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.checkBoxPromptStudio.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.checkBoxPromptStudio.Location = New System.Drawing.Point(269, 22)
        Me.checkBoxPromptStudio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.checkBoxPromptStudio.Name = "checkBoxPromptStudio"
        Me.checkBoxPromptStudio.Size = New System.Drawing.Size(117, 18)
        Me.checkBoxPromptStudio.TabIndex = 4
        Me.checkBoxPromptStudio.Text = "Prompt on startup?"
        Me.checkBoxPromptStudio.UseVisualStyleBackColor = True
        '
        'GroupBoxVoIP
        '
        Me.GroupBoxVoIP.Controls.Add(Me.LabelVOIPOut)
        Me.GroupBoxVoIP.Controls.Add(Me.ComboBoxVOIPOut)
        Me.GroupBoxVoIP.Controls.Add(Me.LabelVOIPIn)
        Me.GroupBoxVoIP.Controls.Add(Me.ComboBoxVOIPIn)
        Me.GroupBoxVoIP.Controls.Add(Me.CheckBoxVoipEnabled)
        Me.GroupBoxVoIP.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBoxVoIP.Location = New System.Drawing.Point(13, 263)
        Me.GroupBoxVoIP.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxVoIP.Name = "GroupBoxVoIP"
        Me.GroupBoxVoIP.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBoxVoIP.Size = New System.Drawing.Size(394, 82)
        Me.GroupBoxVoIP.TabIndex = 12
        Me.GroupBoxVoIP.TabStop = False
        Me.GroupBoxVoIP.Text = "VoIP Softphone"
        '
        'LabelVOIPOut
        '
        Me.LabelVOIPOut.AutoSize = True
        Me.LabelVOIPOut.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelVOIPOut.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelVOIPOut.Location = New System.Drawing.Point(71, 55)
        Me.LabelVOIPOut.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelVOIPOut.Name = "LabelVOIPOut"
        Me.LabelVOIPOut.Size = New System.Drawing.Size(42, 14)
        Me.LabelVOIPOut.TabIndex = 46
        Me.LabelVOIPOut.Text = "Output:"
        '
        'ComboBoxVOIPOut
        '
        Me.ComboBoxVOIPOut.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxVOIPOut.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxVOIPOut.FormattingEnabled = True
        Me.ComboBoxVOIPOut.Location = New System.Drawing.Point(115, 50)
        Me.ComboBoxVOIPOut.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComboBoxVOIPOut.Name = "ComboBoxVOIPOut"
        Me.ComboBoxVOIPOut.Size = New System.Drawing.Size(271, 22)
        Me.ComboBoxVOIPOut.TabIndex = 45
        '
        'LabelVOIPIn
        '
        Me.LabelVOIPIn.AutoSize = True
        Me.LabelVOIPIn.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelVOIPIn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelVOIPIn.Location = New System.Drawing.Point(80, 28)
        Me.LabelVOIPIn.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelVOIPIn.Name = "LabelVOIPIn"
        Me.LabelVOIPIn.Size = New System.Drawing.Size(33, 14)
        Me.LabelVOIPIn.TabIndex = 44
        Me.LabelVOIPIn.Text = "Input:"
        '
        'ComboBoxVOIPIn
        '
        Me.ComboBoxVOIPIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxVOIPIn.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxVOIPIn.FormattingEnabled = True
        Me.ComboBoxVOIPIn.Location = New System.Drawing.Point(115, 25)
        Me.ComboBoxVOIPIn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComboBoxVOIPIn.Name = "ComboBoxVOIPIn"
        Me.ComboBoxVOIPIn.Size = New System.Drawing.Size(271, 22)
        Me.ComboBoxVOIPIn.TabIndex = 7
        '
        'CheckBoxVoipEnabled
        '
        Me.CheckBoxVoipEnabled.AutoSize = True
        Me.CheckBoxVoipEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBoxVoipEnabled.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.CheckBoxVoipEnabled.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxVoipEnabled.Location = New System.Drawing.Point(9, 27)
        Me.CheckBoxVoipEnabled.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CheckBoxVoipEnabled.Name = "CheckBoxVoipEnabled"
        Me.CheckBoxVoipEnabled.Size = New System.Drawing.Size(64, 18)
        Me.CheckBoxVoipEnabled.TabIndex = 8
        Me.CheckBoxVoipEnabled.Text = "Enable?"
        Me.CheckBoxVoipEnabled.UseVisualStyleBackColor = True
        '
        'groupVSet
        '
        Me.groupVSet.Controls.Add(Me.TextVSetIPAddress)
        Me.groupVSet.Controls.Add(Me.Label1)
        Me.groupVSet.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupVSet.Location = New System.Drawing.Point(13, 353)
        Me.groupVSet.Name = "groupVSet"
        Me.groupVSet.Size = New System.Drawing.Size(394, 55)
        Me.groupVSet.TabIndex = 13
        Me.groupVSet.TabStop = False
        Me.groupVSet.Text = "VSet"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 14)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "IP Address"
        '
        'TextVSetIPAddress
        '
        Me.TextVSetIPAddress.Location = New System.Drawing.Point(115, 21)
        Me.TextVSetIPAddress.Name = "TextVSetIPAddress"
        Me.TextVSetIPAddress.Size = New System.Drawing.Size(270, 20)
        Me.TextVSetIPAddress.TabIndex = 2
        '
        'SettingsXScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupVSet)
        Me.Controls.Add(Me.GroupBoxCallProvider)
        Me.Controls.Add(Me.GroupBoxVoIP)
        Me.Controls.Add(Me.GroupBoxStartupConfig)
        Me.Controls.Add(Me.GroupBoxOther)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsXScreen"
        Me.Size = New System.Drawing.Size(422, 429)
        Me.GroupBoxCallProvider.ResumeLayout(False)
        Me.GroupBoxCallProvider.PerformLayout()
        Me.GroupBoxOther.ResumeLayout(False)
        Me.GroupBoxOther.PerformLayout()
        CType(Me.NumericUpDownDialDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownDialPrefixCharLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxStartupConfig.ResumeLayout(False)
        Me.GroupBoxStartupConfig.PerformLayout()
        Me.GroupBoxVoIP.ResumeLayout(False)
        Me.GroupBoxVoIP.PerformLayout()
        Me.groupVSet.ResumeLayout(False)
        Me.groupVSet.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxCallProvider As System.Windows.Forms.GroupBox
    Friend WithEvents labeliQPwd As System.Windows.Forms.Label
    Friend WithEvents textPassword As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxOther As System.Windows.Forms.GroupBox
    Friend WithEvents LabelOutboundDialPrefix As System.Windows.Forms.Label
    Friend WithEvents TextBoxOutboundDialPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents LabelDialPrefixCharLength As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownDialPrefixCharLength As System.Windows.Forms.NumericUpDown
    Public WithEvents TextBoxCallProviderIP As System.Windows.Forms.TextBox
    Friend WithEvents LabelCallProvider As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCallProvider As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBoxStartupConfig As System.Windows.Forms.GroupBox
    Friend WithEvents labelCurrentDefaultDirector As System.Windows.Forms.Label
    Friend WithEvents comboBoxDefaultDirector As System.Windows.Forms.ComboBox
    Friend WithEvents checkBoxPromptDirector As System.Windows.Forms.CheckBox
    Friend WithEvents labelCurrentDefaultShow As System.Windows.Forms.Label
    Friend WithEvents comboBoxDefaultShow As System.Windows.Forms.ComboBox
    Friend WithEvents checkBoxPromptShow As System.Windows.Forms.CheckBox
    Friend WithEvents labelCurrentDefaultStudio As System.Windows.Forms.Label
    Friend WithEvents comboBoxDefaultStudio As System.Windows.Forms.ComboBox
    Friend WithEvents checkBoxPromptStudio As System.Windows.Forms.CheckBox
    Friend WithEvents LabelDialDelay As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownDialDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBoxVoIP As System.Windows.Forms.GroupBox
    Friend WithEvents LabelVOIPIn As System.Windows.Forms.Label
    Friend WithEvents ComboBoxVOIPIn As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxVoipEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents LabelVOIPOut As System.Windows.Forms.Label
    Friend WithEvents ComboBoxVOIPOut As System.Windows.Forms.ComboBox
    Friend WithEvents LabelDefaultMode As System.Windows.Forms.Label
    Friend WithEvents comboBoxDeviceMode As System.Windows.Forms.ComboBox
    Friend WithEvents checkBoxPromptDeviceMode As System.Windows.Forms.CheckBox
    Friend WithEvents groupVSet As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextVSetIPAddress As System.Windows.Forms.TextBox

End Class
