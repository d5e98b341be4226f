<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogAudioIO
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogAudioIO))
        Me.DataGridViewIO = New System.Windows.Forms.DataGridView()
        Me.ColumnDevice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnInput = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnOutput = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnEdit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelSettingsMissing = New System.Windows.Forms.Label()
        Me.LabelDuplicates = New System.Windows.Forms.Label()
        Me.LabelDevicesMissing = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxTotalDevices = New System.Windows.Forms.ComboBox()
        Me.ButtonDone = New System.Windows.Forms.Button()
        Me.ButtonReselectDevices = New System.Windows.Forms.Button()
        Me.ComboBoxAsio = New System.Windows.Forms.ComboBox()
        Me.LabelAsio = New System.Windows.Forms.Label()
        Me.ButtonChangeAsio = New System.Windows.Forms.Button()
        Me.ButtonAsioSettings = New System.Windows.Forms.Button()
        Me.LabelLoadingAudio = New System.Windows.Forms.Label()
        CType(Me.DataGridViewIO, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridViewIO
        '
        Me.DataGridViewIO.AllowUserToAddRows = False
        Me.DataGridViewIO.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.DataGridViewIO, "DataGridViewIO")
        Me.DataGridViewIO.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewIO.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnDevice, Me.ColumnInput, Me.ColumnOutput, Me.ColumnEdit})
        Me.DataGridViewIO.Name = "DataGridViewIO"
        Me.DataGridViewIO.ShowEditingIcon = False
        '
        'ColumnDevice
        '
        Me.ColumnDevice.Frozen = True
        resources.ApplyResources(Me.ColumnDevice, "ColumnDevice")
        Me.ColumnDevice.Name = "ColumnDevice"
        Me.ColumnDevice.ReadOnly = True
        '
        'ColumnInput
        '
        resources.ApplyResources(Me.ColumnInput, "ColumnInput")
        Me.ColumnInput.Name = "ColumnInput"
        Me.ColumnInput.ReadOnly = True
        Me.ColumnInput.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnInput.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColumnOutput
        '
        resources.ApplyResources(Me.ColumnOutput, "ColumnOutput")
        Me.ColumnOutput.Name = "ColumnOutput"
        Me.ColumnOutput.ReadOnly = True
        Me.ColumnOutput.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnOutput.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColumnEdit
        '
        resources.ApplyResources(Me.ColumnEdit, "ColumnEdit")
        Me.ColumnEdit.Name = "ColumnEdit"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'LabelSettingsMissing
        '
        resources.ApplyResources(Me.LabelSettingsMissing, "LabelSettingsMissing")
        Me.LabelSettingsMissing.ForeColor = System.Drawing.Color.Red
        Me.LabelSettingsMissing.Name = "LabelSettingsMissing"
        '
        'LabelDuplicates
        '
        resources.ApplyResources(Me.LabelDuplicates, "LabelDuplicates")
        Me.LabelDuplicates.ForeColor = System.Drawing.Color.Red
        Me.LabelDuplicates.Name = "LabelDuplicates"
        '
        'LabelDevicesMissing
        '
        resources.ApplyResources(Me.LabelDevicesMissing, "LabelDevicesMissing")
        Me.LabelDevicesMissing.ForeColor = System.Drawing.Color.Red
        Me.LabelDevicesMissing.Name = "LabelDevicesMissing"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'ComboBoxTotalDevices
        '
        Me.ComboBoxTotalDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTotalDevices.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxTotalDevices, "ComboBoxTotalDevices")
        Me.ComboBoxTotalDevices.Name = "ComboBoxTotalDevices"
        '
        'ButtonDone
        '
        resources.ApplyResources(Me.ButtonDone, "ButtonDone")
        Me.ButtonDone.Name = "ButtonDone"
        Me.ButtonDone.UseVisualStyleBackColor = True
        '
        'ButtonReselectDevices
        '
        resources.ApplyResources(Me.ButtonReselectDevices, "ButtonReselectDevices")
        Me.ButtonReselectDevices.Name = "ButtonReselectDevices"
        Me.ButtonReselectDevices.UseVisualStyleBackColor = True
        '
        'ComboBoxAsio
        '
        Me.ComboBoxAsio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAsio.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxAsio, "ComboBoxAsio")
        Me.ComboBoxAsio.Name = "ComboBoxAsio"
        '
        'LabelAsio
        '
        resources.ApplyResources(Me.LabelAsio, "LabelAsio")
        Me.LabelAsio.Name = "LabelAsio"
        '
        'ButtonChangeAsio
        '
        resources.ApplyResources(Me.ButtonChangeAsio, "ButtonChangeAsio")
        Me.ButtonChangeAsio.Name = "ButtonChangeAsio"
        Me.ButtonChangeAsio.UseVisualStyleBackColor = True
        '
        'ButtonAsioSettings
        '
        resources.ApplyResources(Me.ButtonAsioSettings, "ButtonAsioSettings")
        Me.ButtonAsioSettings.Name = "ButtonAsioSettings"
        Me.ButtonAsioSettings.UseVisualStyleBackColor = True
        '
        'LabelLoadingAudio
        '
        resources.ApplyResources(Me.LabelLoadingAudio, "LabelLoadingAudio")
        Me.LabelLoadingAudio.Name = "LabelLoadingAudio"
        '
        'DialogAudioIO
        '
        Me.AcceptButton = Me.ButtonDone
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelLoadingAudio)
        Me.Controls.Add(Me.ButtonAsioSettings)
        Me.Controls.Add(Me.ButtonChangeAsio)
        Me.Controls.Add(Me.ComboBoxAsio)
        Me.Controls.Add(Me.LabelAsio)
        Me.Controls.Add(Me.ButtonReselectDevices)
        Me.Controls.Add(Me.ButtonDone)
        Me.Controls.Add(Me.ComboBoxTotalDevices)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelDevicesMissing)
        Me.Controls.Add(Me.LabelDuplicates)
        Me.Controls.Add(Me.LabelSettingsMissing)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DataGridViewIO)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogAudioIO"
        Me.ShowInTaskbar = False
        CType(Me.DataGridViewIO, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridViewIO As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ColumnDevice As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnInput As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnOutput As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnEdit As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents LabelSettingsMissing As System.Windows.Forms.Label
    Friend WithEvents LabelDuplicates As System.Windows.Forms.Label
    Friend WithEvents LabelDevicesMissing As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxTotalDevices As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonDone As System.Windows.Forms.Button
    Friend WithEvents ButtonReselectDevices As System.Windows.Forms.Button
    Friend WithEvents ComboBoxAsio As System.Windows.Forms.ComboBox
    Friend WithEvents LabelAsio As System.Windows.Forms.Label
    Friend WithEvents ButtonChangeAsio As System.Windows.Forms.Button
    Friend WithEvents ButtonAsioSettings As System.Windows.Forms.Button
    Friend WithEvents LabelLoadingAudio As System.Windows.Forms.Label
End Class
