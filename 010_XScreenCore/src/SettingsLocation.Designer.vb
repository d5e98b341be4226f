<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsLocation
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
        Me.lblWithheldNumberExceptionsHelp = New System.Windows.Forms.Label
        Me.lblWithheldNumberExceptions = New System.Windows.Forms.Label
        Me.textWithheldNumberExceptions = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.ComboBoxCountryCode = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelLocation = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LabelInternationalNumber = New System.Windows.Forms.Label
        Me.TextBoxInternationalCode = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.LabelInboundNumber = New System.Windows.Forms.Label
        Me.TextBoxLongDistanceCode = New System.Windows.Forms.TextBox
        Me.TextBoxTestNumber = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBoxAreaCode = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.NumericUpDownMinimumLookupLength = New System.Windows.Forms.NumericUpDown
        Me.groupBoxSettings.SuspendLayout()
        CType(Me.NumericUpDownMinimumLookupLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.lblWithheldNumberExceptionsHelp)
        Me.groupBoxSettings.Controls.Add(Me.lblWithheldNumberExceptions)
        Me.groupBoxSettings.Controls.Add(Me.textWithheldNumberExceptions)
        Me.groupBoxSettings.Controls.Add(Me.Label16)
        Me.groupBoxSettings.Controls.Add(Me.Label12)
        Me.groupBoxSettings.Controls.Add(Me.ComboBoxCountryCode)
        Me.groupBoxSettings.Controls.Add(Me.Label11)
        Me.groupBoxSettings.Controls.Add(Me.Label1)
        Me.groupBoxSettings.Controls.Add(Me.LabelLocation)
        Me.groupBoxSettings.Controls.Add(Me.Label2)
        Me.groupBoxSettings.Controls.Add(Me.LabelInternationalNumber)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxInternationalCode)
        Me.groupBoxSettings.Controls.Add(Me.Label8)
        Me.groupBoxSettings.Controls.Add(Me.Label3)
        Me.groupBoxSettings.Controls.Add(Me.LabelInboundNumber)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxLongDistanceCode)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxTestNumber)
        Me.groupBoxSettings.Controls.Add(Me.Label4)
        Me.groupBoxSettings.Controls.Add(Me.Label5)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxAreaCode)
        Me.groupBoxSettings.Controls.Add(Me.Label6)
        Me.groupBoxSettings.Controls.Add(Me.NumericUpDownMinimumLookupLength)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 337)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Location Settings"
        '
        'lblWithheldNumberExceptionsHelp
        '
        Me.lblWithheldNumberExceptionsHelp.AutoSize = True
        Me.lblWithheldNumberExceptionsHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lblWithheldNumberExceptionsHelp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblWithheldNumberExceptionsHelp.Location = New System.Drawing.Point(7, 237)
        Me.lblWithheldNumberExceptionsHelp.Name = "lblWithheldNumberExceptionsHelp"
        Me.lblWithheldNumberExceptionsHelp.Size = New System.Drawing.Size(184, 13)
        Me.lblWithheldNumberExceptionsHelp.TabIndex = 62
        Me.lblWithheldNumberExceptionsHelp.Text = "( Separate numbers with '|' character )"
        '
        'lblWithheldNumberExceptions
        '
        Me.lblWithheldNumberExceptions.AutoSize = True
        Me.lblWithheldNumberExceptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lblWithheldNumberExceptions.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblWithheldNumberExceptions.Location = New System.Drawing.Point(7, 224)
        Me.lblWithheldNumberExceptions.Name = "lblWithheldNumberExceptions"
        Me.lblWithheldNumberExceptions.Size = New System.Drawing.Size(243, 13)
        Me.lblWithheldNumberExceptions.TabIndex = 61
        Me.lblWithheldNumberExceptions.Text = "Interpret these numbers as caller number withheld."
        '
        'textWithheldNumberExceptions
        '
        Me.textWithheldNumberExceptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.textWithheldNumberExceptions.Location = New System.Drawing.Point(10, 267)
        Me.textWithheldNumberExceptions.Multiline = True
        Me.textWithheldNumberExceptions.Name = "textWithheldNumberExceptions"
        Me.textWithheldNumberExceptions.Size = New System.Drawing.Size(377, 62)
        Me.textWithheldNumberExceptions.TabIndex = 60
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
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(7, 205)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(48, 13)
        Me.Label12.TabIndex = 58
        Me.Label12.Text = "Location"
        '
        'ComboBoxCountryCode
        '
        Me.ComboBoxCountryCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.ComboBoxCountryCode.FormattingEnabled = True
        Me.ComboBoxCountryCode.Items.AddRange(New Object() {"1", "44", "61"})
        Me.ComboBoxCountryCode.Location = New System.Drawing.Point(185, 25)
        Me.ComboBoxCountryCode.Name = "ComboBoxCountryCode"
        Me.ComboBoxCountryCode.Size = New System.Drawing.Size(100, 21)
        Me.ComboBoxCountryCode.TabIndex = 41
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label11.Location = New System.Drawing.Point(7, 192)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(105, 13)
        Me.Label11.TabIndex = 57
        Me.Label11.Text = "International Number"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(7, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(129, 13)
        Me.Label1.TabIndex = 42
        Me.Label1.Text = "International access code"
        '
        'LabelLocation
        '
        Me.LabelLocation.AutoEllipsis = True
        Me.LabelLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.LabelLocation.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelLocation.Location = New System.Drawing.Point(188, 205)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(199, 13)
        Me.LabelLocation.TabIndex = 56
        Me.LabelLocation.Text = "TEST RESULT"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(7, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 45
        Me.Label2.Text = "Long distance code"
        '
        'LabelInternationalNumber
        '
        Me.LabelInternationalNumber.AutoEllipsis = True
        Me.LabelInternationalNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.LabelInternationalNumber.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelInternationalNumber.Location = New System.Drawing.Point(188, 192)
        Me.LabelInternationalNumber.Name = "LabelInternationalNumber"
        Me.LabelInternationalNumber.Size = New System.Drawing.Size(199, 13)
        Me.LabelInternationalNumber.TabIndex = 55
        Me.LabelInternationalNumber.Text = "TEST RESULT"
        '
        'TextBoxInternationalCode
        '
        Me.TextBoxInternationalCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.TextBoxInternationalCode.Location = New System.Drawing.Point(185, 52)
        Me.TextBoxInternationalCode.Name = "TextBoxInternationalCode"
        Me.TextBoxInternationalCode.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxInternationalCode.TabIndex = 43
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(7, 179)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 13)
        Me.Label8.TabIndex = 54
        Me.Label8.Text = "Equivalent inbound number"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(7, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 47
        Me.Label3.Text = "Country code"
        '
        'LabelInboundNumber
        '
        Me.LabelInboundNumber.AutoEllipsis = True
        Me.LabelInboundNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.LabelInboundNumber.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelInboundNumber.Location = New System.Drawing.Point(188, 179)
        Me.LabelInboundNumber.Name = "LabelInboundNumber"
        Me.LabelInboundNumber.Size = New System.Drawing.Size(199, 13)
        Me.LabelInboundNumber.TabIndex = 53
        Me.LabelInboundNumber.Text = "TEST RESULT"
        '
        'TextBoxLongDistanceCode
        '
        Me.TextBoxLongDistanceCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.TextBoxLongDistanceCode.Location = New System.Drawing.Point(185, 78)
        Me.TextBoxLongDistanceCode.Name = "TextBoxLongDistanceCode"
        Me.TextBoxLongDistanceCode.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxLongDistanceCode.TabIndex = 44
        '
        'TextBoxTestNumber
        '
        Me.TextBoxTestNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.TextBoxTestNumber.Location = New System.Drawing.Point(185, 156)
        Me.TextBoxTestNumber.Name = "TextBoxTestNumber"
        Me.TextBoxTestNumber.Size = New System.Drawing.Size(202, 20)
        Me.TextBoxTestNumber.TabIndex = 49
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(7, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Local area code"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(7, 159)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 13)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = "Enter dialable number to test..."
        '
        'TextBoxAreaCode
        '
        Me.TextBoxAreaCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.TextBoxAreaCode.Location = New System.Drawing.Point(185, 105)
        Me.TextBoxAreaCode.Name = "TextBoxAreaCode"
        Me.TextBoxAreaCode.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxAreaCode.TabIndex = 46
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(7, 131)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(165, 13)
        Me.Label6.TabIndex = 51
        Me.Label6.Text = "Minimum digits for location lookup"
        '
        'NumericUpDownMinimumLookupLength
        '
        Me.NumericUpDownMinimumLookupLength.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.NumericUpDownMinimumLookupLength.Location = New System.Drawing.Point(185, 130)
        Me.NumericUpDownMinimumLookupLength.Maximum = New Decimal(New Integer() {11, 0, 0, 0})
        Me.NumericUpDownMinimumLookupLength.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.NumericUpDownMinimumLookupLength.Name = "NumericUpDownMinimumLookupLength"
        Me.NumericUpDownMinimumLookupLength.Size = New System.Drawing.Size(100, 20)
        Me.NumericUpDownMinimumLookupLength.TabIndex = 48
        Me.NumericUpDownMinimumLookupLength.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'SettingsLocation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsLocation"
        Me.Size = New System.Drawing.Size(421, 347)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        CType(Me.NumericUpDownMinimumLookupLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCountryCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelInternationalNumber As System.Windows.Forms.Label
    Friend WithEvents TextBoxInternationalCode As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LabelInboundNumber As System.Windows.Forms.Label
    Friend WithEvents TextBoxLongDistanceCode As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxTestNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAreaCode As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownMinimumLookupLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents textWithheldNumberExceptions As System.Windows.Forms.TextBox
    Private WithEvents lblWithheldNumberExceptionsHelp As System.Windows.Forms.Label
    Private WithEvents lblWithheldNumberExceptions As System.Windows.Forms.Label
End Class
