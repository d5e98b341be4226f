<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCallLog
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCallLog))
        Dim ColumnHeaderTime As System.Windows.Forms.ColumnHeader
        Dim ColumnHeaderName As System.Windows.Forms.ColumnHeader
        Dim ColumnHeaderLocation As System.Windows.Forms.ColumnHeader
        Dim ColumnHeaderNumber As System.Windows.Forms.ColumnHeader
        Me.ImageListWarning = New System.Windows.Forms.ImageList(Me.components)
        Me.DateTimePickerDay = New System.Windows.Forms.DateTimePicker
        Me.CheckBoxRecentCalls = New System.Windows.Forms.CheckBox
        Me.ContextMenuStripCallLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NumericUpDownRecentHours = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.TimerPurgeCallLog = New System.Windows.Forms.Timer(Me.components)
        Me.cboFilter = New System.Windows.Forms.ComboBox
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.btnClear = New System.Windows.Forms.Button
        Me.ListViewCallLog = New XScreen.Core.ListViewCallLog
        Me.ColumnHeaderIcon = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderAudio = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeaderRating = New System.Windows.Forms.ColumnHeader
        ColumnHeaderTime = New System.Windows.Forms.ColumnHeader
        ColumnHeaderName = New System.Windows.Forms.ColumnHeader
        ColumnHeaderLocation = New System.Windows.Forms.ColumnHeader
        ColumnHeaderNumber = New System.Windows.Forms.ColumnHeader
        Me.ContextMenuStripCallLog.SuspendLayout()
        CType(Me.NumericUpDownRecentHours, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageListWarning
        '
        Me.ImageListWarning.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        resources.ApplyResources(Me.ImageListWarning, "ImageListWarning")
        Me.ImageListWarning.TransparentColor = System.Drawing.Color.Transparent
        '
        'DateTimePickerDay
        '
        resources.ApplyResources(Me.DateTimePickerDay, "DateTimePickerDay")
        Me.DateTimePickerDay.MinDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.DateTimePickerDay.Name = "DateTimePickerDay"
        '
        'CheckBoxRecentCalls
        '
        resources.ApplyResources(Me.CheckBoxRecentCalls, "CheckBoxRecentCalls")
        Me.CheckBoxRecentCalls.Checked = True
        Me.CheckBoxRecentCalls.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxRecentCalls.Name = "CheckBoxRecentCalls"
        Me.CheckBoxRecentCalls.UseVisualStyleBackColor = True
        '
        'ContextMenuStripCallLog
        '
        resources.ApplyResources(Me.ContextMenuStripCallLog, "ContextMenuStripCallLog")
        Me.ContextMenuStripCallLog.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DialToolStripMenuItem, Me.EditToolStripMenuItem})
        Me.ContextMenuStripCallLog.Name = "ContextMenuStripCallLog"
        '
        'DialToolStripMenuItem
        '
        Me.DialToolStripMenuItem.Name = "DialToolStripMenuItem"
        resources.ApplyResources(Me.DialToolStripMenuItem, "DialToolStripMenuItem")
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        resources.ApplyResources(Me.EditToolStripMenuItem, "EditToolStripMenuItem")
        '
        'NumericUpDownRecentHours
        '
        resources.ApplyResources(Me.NumericUpDownRecentHours, "NumericUpDownRecentHours")
        Me.NumericUpDownRecentHours.Maximum = New Decimal(New Integer() {72, 0, 0, 0})
        Me.NumericUpDownRecentHours.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownRecentHours.Name = "NumericUpDownRecentHours"
        Me.NumericUpDownRecentHours.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TimerPurgeCallLog
        '
        Me.TimerPurgeCallLog.Interval = 60000
        '
        'cboFilter
        '
        Me.cboFilter.DisplayMember = "FilterDescription"
        Me.cboFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilter.FormattingEnabled = True
        resources.ApplyResources(Me.cboFilter, "cboFilter")
        Me.cboFilter.Name = "cboFilter"
        Me.cboFilter.ValueMember = "FilterType"
        '
        'txtFilter
        '
        resources.ApplyResources(Me.txtFilter, "txtFilter")
        Me.txtFilter.Name = "txtFilter"
        '
        'btnSearch
        '
        Me.btnSearch.BackgroundImage = My.Resources.Resources.view
        resources.ApplyResources(Me.btnSearch, "btnSearch")
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.BackgroundImage = My.Resources.Resources.delete
        resources.ApplyResources(Me.btnClear, "btnClear")
        Me.btnClear.Name = "btnClear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'ListViewCallLog
        '
        resources.ApplyResources(Me.ListViewCallLog, "ListViewCallLog")
        Me.ListViewCallLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderIcon, Me.ColumnHeaderAudio, ColumnHeaderTime, ColumnHeaderName, ColumnHeaderLocation, ColumnHeaderNumber, Me.ColumnHeaderRating})
        Me.ListViewCallLog.FullRowSelect = True
        Me.ListViewCallLog.HideSelection = False
        Me.ListViewCallLog.MultiSelect = False
        Me.ListViewCallLog.Name = "ListViewCallLog"
        Me.ListViewCallLog.SmallImageList = Me.ImageListWarning
        Me.ListViewCallLog.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListViewCallLog.UseCompatibleStateImageBehavior = False
        Me.ListViewCallLog.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderIcon
        '
        resources.ApplyResources(Me.ColumnHeaderIcon, "ColumnHeaderIcon")
        '
        'ColumnHeaderAudio
        '
        resources.ApplyResources(Me.ColumnHeaderAudio, "ColumnHeaderAudio")
        '
        'ColumnHeaderTime
        '
        resources.ApplyResources(ColumnHeaderTime, "ColumnHeaderTime")
        '
        'ColumnHeaderName
        '
        resources.ApplyResources(ColumnHeaderName, "ColumnHeaderName")
        '
        'ColumnHeaderLocation
        '
        resources.ApplyResources(ColumnHeaderLocation, "ColumnHeaderLocation")
        '
        'ColumnHeaderNumber
        '
        resources.ApplyResources(ColumnHeaderNumber, "ColumnHeaderNumber")
        '
        'ColumnHeaderRating
        '
        resources.ApplyResources(Me.ColumnHeaderRating, "ColumnHeaderRating")
        '
        'FormCallLog
        '
        Me.AutoHidePortion = 0.5
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboFilter)
        Me.Controls.Add(Me.NumericUpDownRecentHours)
        Me.Controls.Add(Me.CheckBoxRecentCalls)
        Me.Controls.Add(Me.ListViewCallLog)
        Me.Controls.Add(Me.DateTimePickerDay)
        Me.HideOnClose = True
        Me.Name = "FormCallLog"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockRightAutoHide
        Me.ContextMenuStripCallLog.ResumeLayout(False)
        CType(Me.NumericUpDownRecentHours, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListViewCallLog As XScreen.Core.ListViewCallLog
    Friend WithEvents ColumnHeaderRating As System.Windows.Forms.ColumnHeader
    Friend WithEvents DateTimePickerDay As System.Windows.Forms.DateTimePicker
    Friend WithEvents CheckBoxRecentCalls As System.Windows.Forms.CheckBox
    Friend WithEvents ColumnHeaderIcon As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageListWarning As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStripCallLog As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NumericUpDownRecentHours As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimerPurgeCallLog As System.Windows.Forms.Timer
    Friend WithEvents ColumnHeaderAudio As System.Windows.Forms.ColumnHeader
    Friend WithEvents cboFilter As System.Windows.Forms.ComboBox
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
End Class
