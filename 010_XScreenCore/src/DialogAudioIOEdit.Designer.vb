<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogAudioIOEdit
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogAudioIOEdit))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBoxInput = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBoxInput = New System.Windows.Forms.ComboBox()
        Me.GroupBoxOutput = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxOutput = New System.Windows.Forms.ComboBox()
        Me.ToolTipLevel = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBoxBuddies = New System.Windows.Forms.GroupBox()
        Me.CheckBoxBuddy1 = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBoxInput.SuspendLayout()
        Me.GroupBoxOutput.SuspendLayout()
        Me.GroupBoxBuddies.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.Name = "OK_Button"
        '
        'Cancel_Button
        '
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Name = "Cancel_Button"
        '
        'GroupBoxInput
        '
        Me.GroupBoxInput.Controls.Add(Me.Label1)
        Me.GroupBoxInput.Controls.Add(Me.ComboBoxInput)
        resources.ApplyResources(Me.GroupBoxInput, "GroupBoxInput")
        Me.GroupBoxInput.Name = "GroupBoxInput"
        Me.GroupBoxInput.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ComboBoxInput
        '
        Me.ComboBoxInput.DropDownHeight = 400
        Me.ComboBoxInput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxInput.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxInput, "ComboBoxInput")
        Me.ComboBoxInput.Name = "ComboBoxInput"
        '
        'GroupBoxOutput
        '
        Me.GroupBoxOutput.Controls.Add(Me.Label3)
        Me.GroupBoxOutput.Controls.Add(Me.ComboBoxOutput)
        resources.ApplyResources(Me.GroupBoxOutput, "GroupBoxOutput")
        Me.GroupBoxOutput.Name = "GroupBoxOutput"
        Me.GroupBoxOutput.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'ComboBoxOutput
        '
        Me.ComboBoxOutput.DropDownHeight = 400
        Me.ComboBoxOutput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOutput.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxOutput, "ComboBoxOutput")
        Me.ComboBoxOutput.Name = "ComboBoxOutput"
        '
        'ToolTipLevel
        '
        Me.ToolTipLevel.AutoPopDelay = 9999999
        Me.ToolTipLevel.InitialDelay = 1
        Me.ToolTipLevel.ReshowDelay = 1
        Me.ToolTipLevel.ShowAlways = True
        '
        'GroupBoxBuddies
        '
        Me.GroupBoxBuddies.Controls.Add(Me.CheckBoxBuddy1)
        resources.ApplyResources(Me.GroupBoxBuddies, "GroupBoxBuddies")
        Me.GroupBoxBuddies.Name = "GroupBoxBuddies"
        Me.GroupBoxBuddies.TabStop = False
        '
        'CheckBoxBuddy1
        '
        resources.ApplyResources(Me.CheckBoxBuddy1, "CheckBoxBuddy1")
        Me.CheckBoxBuddy1.Name = "CheckBoxBuddy1"
        Me.CheckBoxBuddy1.UseVisualStyleBackColor = True
        '
        'DialogAudioIOEdit
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.GroupBoxBuddies)
        Me.Controls.Add(Me.GroupBoxOutput)
        Me.Controls.Add(Me.GroupBoxInput)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogAudioIOEdit"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBoxInput.ResumeLayout(False)
        Me.GroupBoxInput.PerformLayout()
        Me.GroupBoxOutput.ResumeLayout(False)
        Me.GroupBoxOutput.PerformLayout()
        Me.GroupBoxBuddies.ResumeLayout(False)
        Me.GroupBoxBuddies.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBoxInput As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxInput As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBoxOutput As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxOutput As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToolTipLevel As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBoxBuddies As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxBuddy1 As System.Windows.Forms.CheckBox

End Class
