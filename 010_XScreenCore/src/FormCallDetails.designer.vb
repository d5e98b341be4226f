<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCallDetails
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        Catch objForm As ObjectDisposedException
            ' thrown when MDI parent is closing...  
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCallDetails))
        Me.LabelScreened = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonSendPrizeInfo = New System.Windows.Forms.Button()
        Me.CheckBoxScreened = New System.Windows.Forms.CheckBox()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.labelRating = New System.Windows.Forms.Label()
        Me.labelPoint = New System.Windows.Forms.Label()
        Me.TextBoxPoint = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonCategory = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxNumber = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ButtonAge = New System.Windows.Forms.Button()
        Me.ButtonGender = New System.Windows.Forms.Button()
        Me.ButtonRating = New System.Windows.Forms.Button()
        Me.ButtonAlertLevel = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBoxPostalAddress = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxPrizeDetails = New System.Windows.Forms.TextBox()
        Me.labelCategory = New System.Windows.Forms.Label()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonHistory = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonCopyToDirectory = New System.Windows.Forms.Button()
        Me.ButtonDial = New System.Windows.Forms.Button()
        Me.TextBoxLocation = New System.Windows.Forms.TextBox()
        Me.labelCallInfo = New System.Windows.Forms.Label()
        Me.ToolTipCallInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelScreened
        '
        Me.LabelScreened.AutoEllipsis = True
        resources.ApplyResources(Me.LabelScreened, "LabelScreened")
        Me.LabelScreened.Name = "LabelScreened"
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.LabelScreened, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonSendPrizeInfo, 3, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxScreened, 3, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxName, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.labelRating, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.labelPoint, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxPoint, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonCategory, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxNumber, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label11, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label12, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonAge, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonGender, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonRating, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonAlertLevel, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxPostalAddress, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxPrizeDetails, 3, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.labelCategory, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxLocation, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.labelCallInfo, 3, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'ButtonSendPrizeInfo
        '
        resources.ApplyResources(Me.ButtonSendPrizeInfo, "ButtonSendPrizeInfo")
        Me.ButtonSendPrizeInfo.AutoEllipsis = True
        Me.ButtonSendPrizeInfo.Image = My.Resources.Resources.package
        Me.ButtonSendPrizeInfo.Name = "ButtonSendPrizeInfo"
        Me.ButtonSendPrizeInfo.UseVisualStyleBackColor = True
        '
        'CheckBoxScreened
        '
        resources.ApplyResources(Me.CheckBoxScreened, "CheckBoxScreened")
        Me.CheckBoxScreened.Image = My.Resources.Resources.category_none
        Me.CheckBoxScreened.Name = "CheckBoxScreened"
        Me.CheckBoxScreened.UseVisualStyleBackColor = True
        '
        'TextBoxName
        '
        resources.ApplyResources(Me.TextBoxName, "TextBoxName")
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxName, 2)
        Me.TextBoxName.Name = "TextBoxName"
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'labelRating
        '
        Me.labelRating.AutoEllipsis = True
        resources.ApplyResources(Me.labelRating, "labelRating")
        Me.labelRating.Name = "labelRating"
        '
        'labelPoint
        '
        resources.ApplyResources(Me.labelPoint, "labelPoint")
        Me.labelPoint.AutoEllipsis = True
        Me.labelPoint.Name = "labelPoint"
        '
        'TextBoxPoint
        '
        resources.ApplyResources(Me.TextBoxPoint, "TextBoxPoint")
        Me.TableLayoutPanel1.SetColumnSpan(Me.TextBoxPoint, 2)
        Me.TextBoxPoint.Name = "TextBoxPoint"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.AutoEllipsis = True
        Me.Label1.Name = "Label1"
        '
        'ButtonCategory
        '
        resources.ApplyResources(Me.ButtonCategory, "ButtonCategory")
        Me.ButtonCategory.AutoEllipsis = True
        Me.ButtonCategory.Image = My.Resources.Resources.category_none
        Me.ButtonCategory.Name = "ButtonCategory"
        Me.ButtonCategory.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.AutoEllipsis = True
        Me.Label4.Name = "Label4"
        '
        'TextBoxNumber
        '
        resources.ApplyResources(Me.TextBoxNumber, "TextBoxNumber")
        Me.TextBoxNumber.Name = "TextBoxNumber"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.AutoEllipsis = True
        Me.Label3.Name = "Label3"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'ButtonAge
        '
        resources.ApplyResources(Me.ButtonAge, "ButtonAge")
        Me.ButtonAge.AutoEllipsis = True
        Me.ButtonAge.Name = "ButtonAge"
        Me.ButtonAge.UseVisualStyleBackColor = True
        '
        'ButtonGender
        '
        resources.ApplyResources(Me.ButtonGender, "ButtonGender")
        Me.ButtonGender.AutoEllipsis = True
        Me.ButtonGender.Image = My.Resources.Resources.category_none
        Me.ButtonGender.Name = "ButtonGender"
        Me.ButtonGender.UseVisualStyleBackColor = True
        '
        'ButtonRating
        '
        resources.ApplyResources(Me.ButtonRating, "ButtonRating")
        Me.ButtonRating.AutoEllipsis = True
        Me.ButtonRating.Name = "ButtonRating"
        Me.ButtonRating.UseVisualStyleBackColor = True
        '
        'ButtonAlertLevel
        '
        Me.ButtonAlertLevel.AutoEllipsis = True
        Me.ButtonAlertLevel.Image = My.Resources.Resources.category_none
        resources.ApplyResources(Me.ButtonAlertLevel, "ButtonAlertLevel")
        Me.ButtonAlertLevel.Name = "ButtonAlertLevel"
        Me.ButtonAlertLevel.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.AutoEllipsis = True
        Me.Label6.Name = "Label6"
        '
        'TextBoxPostalAddress
        '
        resources.ApplyResources(Me.TextBoxPostalAddress, "TextBoxPostalAddress")
        Me.TextBoxPostalAddress.Name = "TextBoxPostalAddress"
        Me.TableLayoutPanel1.SetRowSpan(Me.TextBoxPostalAddress, 3)
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.AutoEllipsis = True
        Me.Label5.Name = "Label5"
        '
        'TextBoxPrizeDetails
        '
        resources.ApplyResources(Me.TextBoxPrizeDetails, "TextBoxPrizeDetails")
        Me.TextBoxPrizeDetails.Name = "TextBoxPrizeDetails"
        Me.TableLayoutPanel1.SetRowSpan(Me.TextBoxPrizeDetails, 2)
        '
        'labelCategory
        '
        resources.ApplyResources(Me.labelCategory, "labelCategory")
        Me.labelCategory.Name = "labelCategory"
        '
        'TableLayoutPanel3
        '
        resources.ApplyResources(Me.TableLayoutPanel3, "TableLayoutPanel3")
        Me.TableLayoutPanel3.Controls.Add(Me.ButtonHistory, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        '
        'ButtonHistory
        '
        resources.ApplyResources(Me.ButtonHistory, "ButtonHistory")
        Me.ButtonHistory.Image = My.Resources.Resources.view
        Me.ButtonHistory.Name = "ButtonHistory"
        Me.ButtonHistory.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonCopyToDirectory, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ButtonDial, 0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'ButtonCopyToDirectory
        '
        resources.ApplyResources(Me.ButtonCopyToDirectory, "ButtonCopyToDirectory")
        Me.ButtonCopyToDirectory.Image = My.Resources.Resources.book_open
        Me.ButtonCopyToDirectory.Name = "ButtonCopyToDirectory"
        Me.ButtonCopyToDirectory.UseVisualStyleBackColor = True
        '
        'ButtonDial
        '
        resources.ApplyResources(Me.ButtonDial, "ButtonDial")
        Me.ButtonDial.Image = My.Resources.Resources.phone_call1
        Me.ButtonDial.Name = "ButtonDial"
        Me.ButtonDial.UseVisualStyleBackColor = True
        '
        'TextBoxLocation
        '
        resources.ApplyResources(Me.TextBoxLocation, "TextBoxLocation")
        Me.TextBoxLocation.Name = "TextBoxLocation"
        '
        'labelCallInfo
        '
        resources.ApplyResources(Me.labelCallInfo, "labelCallInfo")
        Me.labelCallInfo.AutoEllipsis = True
        Me.labelCallInfo.ForeColor = System.Drawing.Color.Red
        Me.labelCallInfo.Name = "labelCallInfo"
        '
        'FormCallDetails
        '
        Me.AllowDrop = True
        Me.AutoHidePortion = CType(0.5R, Double)
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.HideOnClose = True
        Me.Name = "FormCallDetails"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockRight
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelScreened As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonSendPrizeInfo As System.Windows.Forms.Button
    Friend WithEvents CheckBoxScreened As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents labelRating As System.Windows.Forms.Label
    Friend WithEvents labelPoint As System.Windows.Forms.Label
    Friend WithEvents TextBoxPoint As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonCategory As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNumber As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLocation As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ButtonAge As System.Windows.Forms.Button
    Friend WithEvents ButtonGender As System.Windows.Forms.Button
    Friend WithEvents ButtonRating As System.Windows.Forms.Button
    Friend WithEvents ButtonAlertLevel As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPostalAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPrizeDetails As System.Windows.Forms.TextBox
    Friend WithEvents labelCategory As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonHistory As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonCopyToDirectory As System.Windows.Forms.Button
    Friend WithEvents ButtonDial As System.Windows.Forms.Button
    Friend WithEvents labelCallInfo As System.Windows.Forms.Label
    Friend WithEvents ToolTipCallInfo As System.Windows.Forms.ToolTip
End Class
