<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFirstTimeLocationSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogFirstTimeLocationSettings))
        Me.TextBoxLocalAreaCode = New System.Windows.Forms.TextBox
        Me.TextBoxCountryCode = New System.Windows.Forms.TextBox
        Me.LabelCountryCode = New System.Windows.Forms.Label
        Me.LabelLocalAreaCode = New System.Windows.Forms.Label
        Me.LabelPrefix = New System.Windows.Forms.Label
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.GroupBoxLocationSettings = New System.Windows.Forms.GroupBox
        Me.TextBoxPrefix = New System.Windows.Forms.TextBox
        Me.LabelInfo = New System.Windows.Forms.Label
        Me.GroupBoxLocationSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxLocalAreaCode
        '
        resources.ApplyResources(Me.TextBoxLocalAreaCode, "TextBoxLocalAreaCode")
        Me.TextBoxLocalAreaCode.Name = "TextBoxLocalAreaCode"
        '
        'TextBoxCountryCode
        '
        resources.ApplyResources(Me.TextBoxCountryCode, "TextBoxCountryCode")
        Me.TextBoxCountryCode.Name = "TextBoxCountryCode"
        '
        'LabelCountryCode
        '
        resources.ApplyResources(Me.LabelCountryCode, "LabelCountryCode")
        Me.LabelCountryCode.Name = "LabelCountryCode"
        '
        'LabelLocalAreaCode
        '
        resources.ApplyResources(Me.LabelLocalAreaCode, "LabelLocalAreaCode")
        Me.LabelLocalAreaCode.Name = "LabelLocalAreaCode"
        '
        'LabelPrefix
        '
        resources.ApplyResources(Me.LabelPrefix, "LabelPrefix")
        Me.LabelPrefix.Name = "LabelPrefix"
        '
        'ButtonOK
        '
        resources.ApplyResources(Me.ButtonOK, "ButtonOK")
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'GroupBoxLocationSettings
        '
        Me.GroupBoxLocationSettings.Controls.Add(Me.TextBoxPrefix)
        Me.GroupBoxLocationSettings.Controls.Add(Me.LabelCountryCode)
        Me.GroupBoxLocationSettings.Controls.Add(Me.ButtonOK)
        Me.GroupBoxLocationSettings.Controls.Add(Me.LabelPrefix)
        Me.GroupBoxLocationSettings.Controls.Add(Me.TextBoxLocalAreaCode)
        Me.GroupBoxLocationSettings.Controls.Add(Me.LabelLocalAreaCode)
        Me.GroupBoxLocationSettings.Controls.Add(Me.TextBoxCountryCode)
        resources.ApplyResources(Me.GroupBoxLocationSettings, "GroupBoxLocationSettings")
        Me.GroupBoxLocationSettings.Name = "GroupBoxLocationSettings"
        Me.GroupBoxLocationSettings.TabStop = False
        '
        'TextBoxPrefix
        '
        resources.ApplyResources(Me.TextBoxPrefix, "TextBoxPrefix")
        Me.TextBoxPrefix.Name = "TextBoxPrefix"
        '
        'LabelInfo
        '
        resources.ApplyResources(Me.LabelInfo, "LabelInfo")
        Me.LabelInfo.MaximumSize = New System.Drawing.Size(400, 40)
        Me.LabelInfo.MinimumSize = New System.Drawing.Size(400, 40)
        Me.LabelInfo.Name = "LabelInfo"
        '
        'DialogFirstTimeLocationSettings
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelInfo)
        Me.Controls.Add(Me.GroupBoxLocationSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogFirstTimeLocationSettings"
        Me.ShowInTaskbar = False
        Me.GroupBoxLocationSettings.ResumeLayout(False)
        Me.GroupBoxLocationSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxLocalAreaCode As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxCountryCode As System.Windows.Forms.TextBox
    Friend WithEvents LabelCountryCode As System.Windows.Forms.Label
    Friend WithEvents LabelLocalAreaCode As System.Windows.Forms.Label
    Friend WithEvents LabelPrefix As System.Windows.Forms.Label
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents GroupBoxLocationSettings As System.Windows.Forms.GroupBox
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents TextBoxPrefix As System.Windows.Forms.TextBox
End Class
