<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogSettings))
        Me.ContextMenuStripRedial = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.radioBtnXScreen = New System.Windows.Forms.RadioButton()
        Me.radioBtnDUMMY = New System.Windows.Forms.RadioButton()
        Me.radioBtnImage = New System.Windows.Forms.RadioButton()
        Me.radioBtnLocation = New System.Windows.Forms.RadioButton()
        Me.radioBtnWeb = New System.Windows.Forms.RadioButton()
        Me.radioBtnLayout = New System.Windows.Forms.RadioButton()
        Me.radioBtnClock = New System.Windows.Forms.RadioButton()
        Me.radioBtnGPIO = New System.Windows.Forms.RadioButton()
        Me.radioBtnBuddy = New System.Windows.Forms.RadioButton()
        Me.radioBtnChat = New System.Windows.Forms.RadioButton()
        Me.radioBtnHandset = New System.Windows.Forms.RadioButton()
        Me.radioBtnEditor = New System.Windows.Forms.RadioButton()
        Me.radioBtnAudio = New System.Windows.Forms.RadioButton()
        Me.radioBtnData = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStripRedial
        '
        resources.ApplyResources(Me.ContextMenuStripRedial, "ContextMenuStripRedial")
        Me.ContextMenuStripRedial.Name = "ContextMenuStripRedial"
        Me.ContextMenuStripRedial.ShowImageMargin = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnXScreen, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnDUMMY, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnImage, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnLocation, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnWeb, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnLayout, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnClock, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnGPIO, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnBuddy, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnChat, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnHandset, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnEditor, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnAudio, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.radioBtnData, 0, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'radioBtnXScreen
        '
        resources.ApplyResources(Me.radioBtnXScreen, "radioBtnXScreen")
        Me.radioBtnXScreen.Checked = True
        Me.radioBtnXScreen.Name = "radioBtnXScreen"
        Me.radioBtnXScreen.TabStop = True
        Me.radioBtnXScreen.UseVisualStyleBackColor = True
        '
        'radioBtnDUMMY
        '
        resources.ApplyResources(Me.radioBtnDUMMY, "radioBtnDUMMY")
        Me.radioBtnDUMMY.Checked = True
        Me.radioBtnDUMMY.Name = "radioBtnDUMMY"
        Me.radioBtnDUMMY.TabStop = True
        Me.radioBtnDUMMY.UseVisualStyleBackColor = True
        '
        'radioBtnImage
        '
        resources.ApplyResources(Me.radioBtnImage, "radioBtnImage")
        Me.radioBtnImage.Checked = True
        Me.radioBtnImage.Name = "radioBtnImage"
        Me.radioBtnImage.TabStop = True
        Me.radioBtnImage.UseVisualStyleBackColor = True
        '
        'radioBtnLocation
        '
        resources.ApplyResources(Me.radioBtnLocation, "radioBtnLocation")
        Me.radioBtnLocation.BackColor = System.Drawing.SystemColors.Control
        Me.radioBtnLocation.Checked = True
        Me.radioBtnLocation.Name = "radioBtnLocation"
        Me.radioBtnLocation.TabStop = True
        Me.radioBtnLocation.UseVisualStyleBackColor = True
        '
        'radioBtnWeb
        '
        resources.ApplyResources(Me.radioBtnWeb, "radioBtnWeb")
        Me.radioBtnWeb.Checked = True
        Me.radioBtnWeb.Name = "radioBtnWeb"
        Me.radioBtnWeb.TabStop = True
        Me.radioBtnWeb.UseVisualStyleBackColor = True
        '
        'radioBtnLayout
        '
        resources.ApplyResources(Me.radioBtnLayout, "radioBtnLayout")
        Me.radioBtnLayout.Checked = True
        Me.radioBtnLayout.Name = "radioBtnLayout"
        Me.radioBtnLayout.TabStop = True
        Me.radioBtnLayout.UseVisualStyleBackColor = True
        '
        'radioBtnClock
        '
        resources.ApplyResources(Me.radioBtnClock, "radioBtnClock")
        Me.radioBtnClock.Name = "radioBtnClock"
        Me.radioBtnClock.UseVisualStyleBackColor = True
        '
        'radioBtnGPIO
        '
        resources.ApplyResources(Me.radioBtnGPIO, "radioBtnGPIO")
        Me.radioBtnGPIO.BackColor = System.Drawing.SystemColors.Control
        Me.radioBtnGPIO.Checked = True
        Me.radioBtnGPIO.Name = "radioBtnGPIO"
        Me.radioBtnGPIO.TabStop = True
        Me.radioBtnGPIO.UseVisualStyleBackColor = True
        '
        'radioBtnBuddy
        '
        resources.ApplyResources(Me.radioBtnBuddy, "radioBtnBuddy")
        Me.radioBtnBuddy.Checked = True
        Me.radioBtnBuddy.Name = "radioBtnBuddy"
        Me.radioBtnBuddy.TabStop = True
        Me.radioBtnBuddy.UseVisualStyleBackColor = True
        '
        'radioBtnChat
        '
        resources.ApplyResources(Me.radioBtnChat, "radioBtnChat")
        Me.radioBtnChat.Checked = True
        Me.radioBtnChat.Name = "radioBtnChat"
        Me.radioBtnChat.TabStop = True
        Me.radioBtnChat.UseVisualStyleBackColor = True
        '
        'radioBtnHandset
        '
        resources.ApplyResources(Me.radioBtnHandset, "radioBtnHandset")
        Me.radioBtnHandset.Checked = True
        Me.radioBtnHandset.Name = "radioBtnHandset"
        Me.radioBtnHandset.TabStop = True
        Me.radioBtnHandset.UseVisualStyleBackColor = True
        '
        'radioBtnEditor
        '
        resources.ApplyResources(Me.radioBtnEditor, "radioBtnEditor")
        Me.radioBtnEditor.Checked = True
        Me.radioBtnEditor.Name = "radioBtnEditor"
        Me.radioBtnEditor.TabStop = True
        Me.radioBtnEditor.UseVisualStyleBackColor = True
        '
        'radioBtnAudio
        '
        resources.ApplyResources(Me.radioBtnAudio, "radioBtnAudio")
        Me.radioBtnAudio.Checked = True
        Me.radioBtnAudio.Name = "radioBtnAudio"
        Me.radioBtnAudio.TabStop = True
        Me.radioBtnAudio.UseVisualStyleBackColor = True
        '
        'radioBtnData
        '
        resources.ApplyResources(Me.radioBtnData, "radioBtnData")
        Me.radioBtnData.Checked = True
        Me.radioBtnData.Name = "radioBtnData"
        Me.radioBtnData.TabStop = True
        Me.radioBtnData.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.Name = "OK_Button"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.Name = "Cancel_Button"
        '
        'DialogSettings
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogSettings"
        Me.ShowInTaskbar = False
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuStripRedial As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents radioBtnHandset As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnLayout As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnClock As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnGPIO As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnChat As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnData As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnLocation As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnEditor As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnAudio As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnBuddy As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnDUMMY As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnImage As System.Windows.Forms.RadioButton
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents radioBtnWeb As System.Windows.Forms.RadioButton
    Public WithEvents radioBtnXScreen As System.Windows.Forms.RadioButton

End Class
