<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDirectory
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


        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDirectory))
        Me.ImageListWarning = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStripCallLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ComboBoxGroup = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.labelPopulating = New System.Windows.Forms.Label
        Me.ListViewDirectory = New ListViewDirectory
        Me.ColumnHeaderIcon = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderRating = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Dim ColumnHeaderName As System.Windows.Forms.ColumnHeader = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Dim ColumnHeaderLocation As System.Windows.Forms.ColumnHeader = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Dim ColumnHeaderNumber As System.Windows.Forms.ColumnHeader = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStripCallLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageListWarning
        '
        Me.ImageListWarning.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        resources.ApplyResources(Me.ImageListWarning, "ImageListWarning")
        Me.ImageListWarning.TransparentColor = System.Drawing.Color.Transparent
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
        'ComboBoxGroup
        '
        Me.ComboBoxGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxGroup.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxGroup, "ComboBoxGroup")
        Me.ComboBoxGroup.Name = "ComboBoxGroup"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ButtonAdd
        '
        Me.ButtonAdd.Image = My.Resources.Resources.add
        resources.ApplyResources(Me.ButtonAdd, "ButtonAdd")
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.UseVisualStyleBackColor = True
        '
        'ButtonDelete
        '
        resources.ApplyResources(Me.ButtonDelete, "ButtonDelete")
        Me.ButtonDelete.Image = My.Resources.Resources.delete
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.UseVisualStyleBackColor = True
        '
        'labelPopulating
        '
        resources.ApplyResources(Me.labelPopulating, "labelPopulating")
        Me.labelPopulating.Name = "labelPopulating"
        '
        'ListViewDirectory
        '
        resources.ApplyResources(Me.ListViewDirectory, "ListViewDirectory")
        Me.ListViewDirectory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderIcon, ColumnHeaderName, ColumnHeaderLocation, ColumnHeaderNumber, Me.ColumnHeaderRating})
        Me.ListViewDirectory.FullRowSelect = True
        Me.ListViewDirectory.HideSelection = False
        Me.ListViewDirectory.MultiSelect = False
        Me.ListViewDirectory.Name = "ListViewDirectory"
        Me.ListViewDirectory.SmallImageList = Me.ImageListWarning
        Me.ListViewDirectory.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListViewDirectory.UseCompatibleStateImageBehavior = False
        Me.ListViewDirectory.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderIcon
        '
        resources.ApplyResources(Me.ColumnHeaderIcon, "ColumnHeaderIcon")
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
        'FormDirectory
        '
        Me.AutoHidePortion = 0.5
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.labelPopulating)
        Me.Controls.Add(Me.ButtonAdd)
        Me.Controls.Add(Me.ListViewDirectory)
        Me.Controls.Add(Me.ComboBoxGroup)
        Me.HideOnClose = True
        Me.Name = "FormDirectory"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockRightAutoHide
        Me.ContextMenuStripCallLog.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListViewDirectory As ListViewDirectory
    Friend WithEvents ColumnHeaderRating As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderIcon As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageListWarning As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStripCallLog As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ComboBoxGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents labelPopulating As System.Windows.Forms.Label
End Class
