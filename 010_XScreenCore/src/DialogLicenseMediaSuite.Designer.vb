<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogLicenseMediaSuite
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogLicenseMediaSuite))
    Me.ButtonDownloadLicense = New System.Windows.Forms.Button
    Me.TextBoxNotes = New System.Windows.Forms.TextBox
    Me.TextBoxSite = New System.Windows.Forms.TextBox
    Me.TextBoxEmail = New System.Windows.Forms.TextBox
    Me.Label1 = New System.Windows.Forms.Label
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.ButtonSubmit = New System.Windows.Forms.Button
    Me.GroupBoxDetails = New System.Windows.Forms.GroupBox
    Me.ButtonManual = New System.Windows.Forms.Button
    Me.ButtonBrowse = New System.Windows.Forms.Button
    Me.Label4 = New System.Windows.Forms.Label
    Me.TextBoxUniqueId = New System.Windows.Forms.TextBox
    Me.ButtonUniqueIdCopy = New System.Windows.Forms.Button
    Me.GroupBoxDetails.SuspendLayout()
    Me.SuspendLayout()
    '
    'ButtonDownloadLicense
    '
    resources.ApplyResources(Me.ButtonDownloadLicense, "ButtonDownloadLicense")
    Me.ButtonDownloadLicense.Name = "ButtonDownloadLicense"
    Me.ButtonDownloadLicense.UseVisualStyleBackColor = True
    '
    'TextBoxNotes
    '
    resources.ApplyResources(Me.TextBoxNotes, "TextBoxNotes")
    Me.TextBoxNotes.Name = "TextBoxNotes"
    '
    'TextBoxSite
    '
    resources.ApplyResources(Me.TextBoxSite, "TextBoxSite")
    Me.TextBoxSite.Name = "TextBoxSite"
    '
    'TextBoxEmail
    '
    resources.ApplyResources(Me.TextBoxEmail, "TextBoxEmail")
    Me.TextBoxEmail.Name = "TextBoxEmail"
    '
    'Label1
    '
    resources.ApplyResources(Me.Label1, "Label1")
    Me.Label1.Name = "Label1"
    '
    'Label2
    '
    resources.ApplyResources(Me.Label2, "Label2")
    Me.Label2.Name = "Label2"
    '
    'Label3
    '
    resources.ApplyResources(Me.Label3, "Label3")
    Me.Label3.Name = "Label3"
    '
    'ButtonSubmit
    '
    resources.ApplyResources(Me.ButtonSubmit, "ButtonSubmit")
    Me.ButtonSubmit.Name = "ButtonSubmit"
    Me.ButtonSubmit.UseVisualStyleBackColor = True
    '
    'GroupBoxDetails
    '
    Me.GroupBoxDetails.Controls.Add(Me.Label1)
    Me.GroupBoxDetails.Controls.Add(Me.ButtonSubmit)
    Me.GroupBoxDetails.Controls.Add(Me.TextBoxNotes)
    Me.GroupBoxDetails.Controls.Add(Me.Label3)
    Me.GroupBoxDetails.Controls.Add(Me.TextBoxSite)
    Me.GroupBoxDetails.Controls.Add(Me.Label2)
    Me.GroupBoxDetails.Controls.Add(Me.TextBoxEmail)
    resources.ApplyResources(Me.GroupBoxDetails, "GroupBoxDetails")
    Me.GroupBoxDetails.Name = "GroupBoxDetails"
    Me.GroupBoxDetails.TabStop = False
    '
    'ButtonManual
    '
    resources.ApplyResources(Me.ButtonManual, "ButtonManual")
    Me.ButtonManual.Name = "ButtonManual"
    Me.ButtonManual.UseVisualStyleBackColor = True
    '
    'ButtonBrowse
    '
    resources.ApplyResources(Me.ButtonBrowse, "ButtonBrowse")
    Me.ButtonBrowse.Name = "ButtonBrowse"
    Me.ButtonBrowse.UseVisualStyleBackColor = True
    '
    'Label4
    '
    resources.ApplyResources(Me.Label4, "Label4")
    Me.Label4.Name = "Label4"
    '
    'TextBoxUniqueId
    '
    resources.ApplyResources(Me.TextBoxUniqueId, "TextBoxUniqueId")
    Me.TextBoxUniqueId.Name = "TextBoxUniqueId"
    Me.TextBoxUniqueId.ReadOnly = True
    '
    'ButtonUniqueIdCopy
    '
    resources.ApplyResources(Me.ButtonUniqueIdCopy, "ButtonUniqueIdCopy")
    Me.ButtonUniqueIdCopy.Name = "ButtonUniqueIdCopy"
    Me.ButtonUniqueIdCopy.UseVisualStyleBackColor = True
    '
    'DialogLicenseMediaSuite
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.ButtonUniqueIdCopy)
    Me.Controls.Add(Me.TextBoxUniqueId)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.ButtonBrowse)
    Me.Controls.Add(Me.ButtonManual)
    Me.Controls.Add(Me.GroupBoxDetails)
    Me.Controls.Add(Me.ButtonDownloadLicense)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "DialogLicenseMediaSuite"
    Me.ShowInTaskbar = False
    Me.GroupBoxDetails.ResumeLayout(False)
    Me.GroupBoxDetails.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ButtonDownloadLicense As System.Windows.Forms.Button

  Friend WithEvents TextBoxNotes As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxSite As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxEmail As System.Windows.Forms.TextBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents ButtonSubmit As System.Windows.Forms.Button
  Friend WithEvents GroupBoxDetails As System.Windows.Forms.GroupBox
  Friend WithEvents ButtonManual As System.Windows.Forms.Button
  Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents TextBoxUniqueId As System.Windows.Forms.TextBox
  Friend WithEvents ButtonUniqueIdCopy As System.Windows.Forms.Button
End Class
