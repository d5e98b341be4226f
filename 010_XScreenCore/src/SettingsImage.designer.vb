<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsImage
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
        Me.GroupBoxImageDisplayType = New System.Windows.Forms.GroupBox()
        Me.RadioCenterImage = New System.Windows.Forms.RadioButton()
        Me.RadioButtonStretchImage = New System.Windows.Forms.RadioButton()
        Me.RadioButtonNormal = New System.Windows.Forms.RadioButton()
        Me.ButtonImageBrowse = New System.Windows.Forms.Button()
        Me.TextBoxImageLocation = New System.Windows.Forms.TextBox()
        Me.LabelImageLocation = New System.Windows.Forms.Label()
        Me.ButtonPreviewImageDock = New System.Windows.Forms.Button()
        Me.groupBoxSettings.SuspendLayout()
        Me.GroupBoxImageDisplayType.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.ButtonPreviewImageDock)
        Me.groupBoxSettings.Controls.Add(Me.GroupBoxImageDisplayType)
        Me.groupBoxSettings.Controls.Add(Me.ButtonImageBrowse)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxImageLocation)
        Me.groupBoxSettings.Controls.Add(Me.LabelImageLocation)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Image / Logo Settings"
        '
        'GroupBoxImageDisplayType
        '
        Me.GroupBoxImageDisplayType.Controls.Add(Me.RadioCenterImage)
        Me.GroupBoxImageDisplayType.Controls.Add(Me.RadioButtonStretchImage)
        Me.GroupBoxImageDisplayType.Controls.Add(Me.RadioButtonNormal)
        Me.GroupBoxImageDisplayType.Location = New System.Drawing.Point(7, 67)
        Me.GroupBoxImageDisplayType.Name = "GroupBoxImageDisplayType"
        Me.GroupBoxImageDisplayType.Size = New System.Drawing.Size(373, 104)
        Me.GroupBoxImageDisplayType.TabIndex = 23
        Me.GroupBoxImageDisplayType.TabStop = False
        Me.GroupBoxImageDisplayType.Text = "Select Image Display Type"
        '
        'RadioCenterImage
        '
        Me.RadioCenterImage.AutoSize = True
        Me.RadioCenterImage.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.RadioCenterImage.Location = New System.Drawing.Point(16, 67)
        Me.RadioCenterImage.Name = "RadioCenterImage"
        Me.RadioCenterImage.Size = New System.Drawing.Size(303, 18)
        Me.RadioCenterImage.TabIndex = 3
        Me.RadioCenterImage.TabStop = True
        Me.RadioCenterImage.Text = "Centre - the image will be placed at the centre of the dock"
        Me.RadioCenterImage.UseVisualStyleBackColor = True
        '
        'RadioButtonStretchImage
        '
        Me.RadioButtonStretchImage.AutoSize = True
        Me.RadioButtonStretchImage.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.RadioButtonStretchImage.Location = New System.Drawing.Point(16, 43)
        Me.RadioButtonStretchImage.Name = "RadioButtonStretchImage"
        Me.RadioButtonStretchImage.Size = New System.Drawing.Size(355, 18)
        Me.RadioButtonStretchImage.TabIndex = 1
        Me.RadioButtonStretchImage.TabStop = True
        Me.RadioButtonStretchImage.Text = "Stretch - the image will be stretched (or shrunk) to fit the image dock"
        Me.RadioButtonStretchImage.UseVisualStyleBackColor = True
        '
        'RadioButtonNormal
        '
        Me.RadioButtonNormal.AutoSize = True
        Me.RadioButtonNormal.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.RadioButtonNormal.Location = New System.Drawing.Point(16, 19)
        Me.RadioButtonNormal.Name = "RadioButtonNormal"
        Me.RadioButtonNormal.Size = New System.Drawing.Size(296, 18)
        Me.RadioButtonNormal.TabIndex = 0
        Me.RadioButtonNormal.TabStop = True
        Me.RadioButtonNormal.Text = "Normal - the image is placed in the upper-left of the dock"
        Me.RadioButtonNormal.UseVisualStyleBackColor = True
        '
        'ButtonImageBrowse
        '
        Me.ButtonImageBrowse.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.ButtonImageBrowse.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ButtonImageBrowse.Location = New System.Drawing.Point(357, 28)
        Me.ButtonImageBrowse.Name = "ButtonImageBrowse"
        Me.ButtonImageBrowse.Size = New System.Drawing.Size(26, 23)
        Me.ButtonImageBrowse.TabIndex = 22
        Me.ButtonImageBrowse.Text = "..."
        Me.ButtonImageBrowse.UseVisualStyleBackColor = True
        '
        'TextBoxImageLocation
        '
        Me.TextBoxImageLocation.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxImageLocation.Location = New System.Drawing.Point(106, 30)
        Me.TextBoxImageLocation.MaxLength = 50
        Me.TextBoxImageLocation.Name = "TextBoxImageLocation"
        Me.TextBoxImageLocation.Size = New System.Drawing.Size(245, 20)
        Me.TextBoxImageLocation.TabIndex = 20
        '
        'LabelImageLocation
        '
        Me.LabelImageLocation.AutoSize = True
        Me.LabelImageLocation.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.LabelImageLocation.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelImageLocation.Location = New System.Drawing.Point(10, 33)
        Me.LabelImageLocation.Name = "LabelImageLocation"
        Me.LabelImageLocation.Size = New System.Drawing.Size(90, 14)
        Me.LabelImageLocation.TabIndex = 21
        Me.LabelImageLocation.Text = "Select Image File:"
        '
        'ButtonPreviewImageDock
        '
        Me.ButtonPreviewImageDock.Location = New System.Drawing.Point(233, 177)
        Me.ButtonPreviewImageDock.Name = "ButtonPreviewImageDock"
        Me.ButtonPreviewImageDock.Size = New System.Drawing.Size(145, 23)
        Me.ButtonPreviewImageDock.TabIndex = 24
        Me.ButtonPreviewImageDock.Text = "Preview Image Dock"
        Me.ButtonPreviewImageDock.UseVisualStyleBackColor = True
        '
        'SettingsImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsImage"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        Me.GroupBoxImageDisplayType.ResumeLayout(False)
        Me.GroupBoxImageDisplayType.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonImageBrowse As System.Windows.Forms.Button
    Friend WithEvents TextBoxImageLocation As System.Windows.Forms.TextBox
    Friend WithEvents LabelImageLocation As System.Windows.Forms.Label
    Friend WithEvents GroupBoxImageDisplayType As System.Windows.Forms.GroupBox
    Friend WithEvents RadioCenterImage As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonStretchImage As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonNormal As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonPreviewImageDock As System.Windows.Forms.Button

End Class
