<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogExport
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
        Me.fbdExportDirectory = New System.Windows.Forms.FolderBrowserDialog
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.buttonExportLoad = New System.Windows.Forms.Button
        Me.chkOutputColumnHeaders = New System.Windows.Forms.CheckBox
        Me.ButtonExportSave = New System.Windows.Forms.Button
        Me.cboSavedExport = New System.Windows.Forms.ComboBox
        Me.ExportTreeView = New System.Windows.Forms.TreeView
        Me.lblExportFolder = New System.Windows.Forms.Label
        Me.btnDirectoryChange = New System.Windows.Forms.Button
        Me.btnExport = New System.Windows.Forms.Button
        Me.ExportBackgroundWorker = New System.ComponentModel.BackgroundWorker
        Me.ExportProgressBar = New System.Windows.Forms.ProgressBar
        Me.labelExportProgress = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.buttonExportLoad)
        Me.GroupBox1.Controls.Add(Me.chkOutputColumnHeaders)
        Me.GroupBox1.Controls.Add(Me.ButtonExportSave)
        Me.GroupBox1.Controls.Add(Me.cboSavedExport)
        Me.GroupBox1.Controls.Add(Me.ExportTreeView)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(366, 445)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tables && Columns"
        '
        'buttonExportLoad
        '
        Me.buttonExportLoad.Enabled = False
        Me.buttonExportLoad.Location = New System.Drawing.Point(281, 396)
        Me.buttonExportLoad.Name = "buttonExportLoad"
        Me.buttonExportLoad.Size = New System.Drawing.Size(72, 29)
        Me.buttonExportLoad.TabIndex = 12
        Me.buttonExportLoad.Text = "Load"
        Me.buttonExportLoad.UseVisualStyleBackColor = True
        '
        'chkOutputColumnHeaders
        '
        Me.chkOutputColumnHeaders.AutoSize = True
        Me.chkOutputColumnHeaders.Checked = True
        Me.chkOutputColumnHeaders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOutputColumnHeaders.Location = New System.Drawing.Point(15, 368)
        Me.chkOutputColumnHeaders.Name = "chkOutputColumnHeaders"
        Me.chkOutputColumnHeaders.Size = New System.Drawing.Size(190, 17)
        Me.chkOutputColumnHeaders.TabIndex = 10
        Me.chkOutputColumnHeaders.Text = "Output 1st row as column headers."
        Me.chkOutputColumnHeaders.UseVisualStyleBackColor = True
        '
        'ButtonExportSave
        '
        Me.ButtonExportSave.Location = New System.Drawing.Point(281, 361)
        Me.ButtonExportSave.Name = "ButtonExportSave"
        Me.ButtonExportSave.Size = New System.Drawing.Size(72, 29)
        Me.ButtonExportSave.TabIndex = 9
        Me.ButtonExportSave.Text = "Save"
        Me.ButtonExportSave.UseVisualStyleBackColor = True
        '
        'cboSavedExport
        '
        Me.cboSavedExport.FormattingEnabled = True
        Me.cboSavedExport.Items.AddRange(New Object() {"Select saved *.soloExport"})
        Me.cboSavedExport.Location = New System.Drawing.Point(15, 401)
        Me.cboSavedExport.Name = "cboSavedExport"
        Me.cboSavedExport.Size = New System.Drawing.Size(260, 21)
        Me.cboSavedExport.TabIndex = 6
        '
        'ExportTreeView
        '
        Me.ExportTreeView.CheckBoxes = True
        Me.ExportTreeView.Location = New System.Drawing.Point(6, 19)
        Me.ExportTreeView.Name = "ExportTreeView"
        Me.ExportTreeView.Size = New System.Drawing.Size(354, 336)
        Me.ExportTreeView.TabIndex = 5
        '
        'lblExportFolder
        '
        Me.lblExportFolder.AutoSize = True
        Me.lblExportFolder.Location = New System.Drawing.Point(12, 31)
        Me.lblExportFolder.Name = "lblExportFolder"
        Me.lblExportFolder.Size = New System.Drawing.Size(56, 13)
        Me.lblExportFolder.TabIndex = 1
        Me.lblExportFolder.Text = "Undefined"
        '
        'btnDirectoryChange
        '
        Me.btnDirectoryChange.Location = New System.Drawing.Point(323, 19)
        Me.btnDirectoryChange.Name = "btnDirectoryChange"
        Me.btnDirectoryChange.Size = New System.Drawing.Size(30, 26)
        Me.btnDirectoryChange.TabIndex = 0
        Me.btnDirectoryChange.Text = "..."
        Me.btnDirectoryChange.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(281, 87)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(72, 26)
        Me.btnExport.TabIndex = 8
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'ExportBackgroundWorker
        '
        Me.ExportBackgroundWorker.WorkerReportsProgress = True
        '
        'ExportProgressBar
        '
        Me.ExportProgressBar.Location = New System.Drawing.Point(12, 58)
        Me.ExportProgressBar.Name = "ExportProgressBar"
        Me.ExportProgressBar.Size = New System.Drawing.Size(341, 23)
        Me.ExportProgressBar.TabIndex = 9
        '
        'labelExportProgress
        '
        Me.labelExportProgress.AutoSize = True
        Me.labelExportProgress.Location = New System.Drawing.Point(12, 94)
        Me.labelExportProgress.Name = "labelExportProgress"
        Me.labelExportProgress.Size = New System.Drawing.Size(33, 13)
        Me.labelExportProgress.TabIndex = 10
        Me.labelExportProgress.Text = "None"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnDirectoryChange)
        Me.GroupBox3.Controls.Add(Me.lblExportFolder)
        Me.GroupBox3.Controls.Add(Me.labelExportProgress)
        Me.GroupBox3.Controls.Add(Me.btnExport)
        Me.GroupBox3.Controls.Add(Me.ExportProgressBar)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 463)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(366, 132)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Export"
        '
        'DialogExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(381, 599)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fbdExportDirectory As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblExportFolder As System.Windows.Forms.Label
    Friend WithEvents btnDirectoryChange As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents ExportBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ExportProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents labelExportProgress As System.Windows.Forms.Label
    Friend WithEvents ExportTreeView As System.Windows.Forms.TreeView
    Friend WithEvents ButtonExportSave As System.Windows.Forms.Button
    Friend WithEvents cboSavedExport As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkOutputColumnHeaders As System.Windows.Forms.CheckBox
    Friend WithEvents buttonExportLoad As System.Windows.Forms.Button
End Class
