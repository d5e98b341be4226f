<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClockDock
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClockDock))
        Me.LabelTime = New System.Windows.Forms.Label
        Me.LabelDate = New System.Windows.Forms.Label
        Me.TimerTick = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStripOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CountdownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearCountdownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStripOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelTime
        '
        resources.ApplyResources(Me.LabelTime, "LabelTime")
        Me.LabelTime.Name = "LabelTime"
        Me.LabelTime.UseMnemonic = False
        '
        'LabelDate
        '
        resources.ApplyResources(Me.LabelDate, "LabelDate")
        Me.LabelDate.AutoEllipsis = True
        Me.LabelDate.Name = "LabelDate"
        Me.LabelDate.UseMnemonic = False
        '
        'TimerTick
        '
        Me.TimerTick.Enabled = True
        Me.TimerTick.Interval = 1000
        '
        'ContextMenuStripOptions
        '
        Me.ContextMenuStripOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CountdownToolStripMenuItem, Me.ClearCountdownToolStripMenuItem})
        Me.ContextMenuStripOptions.Name = "ContextMenuStripOptions"
        resources.ApplyResources(Me.ContextMenuStripOptions, "ContextMenuStripOptions")
        '
        'CountdownToolStripMenuItem
        '
        Me.CountdownToolStripMenuItem.Name = "CountdownToolStripMenuItem"
        resources.ApplyResources(Me.CountdownToolStripMenuItem, "CountdownToolStripMenuItem")
        '
        'ClearCountdownToolStripMenuItem
        '
        Me.ClearCountdownToolStripMenuItem.Name = "ClearCountdownToolStripMenuItem"
        resources.ApplyResources(Me.ClearCountdownToolStripMenuItem, "ClearCountdownToolStripMenuItem")
        '
        'ClockDock
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ContextMenuStrip = Me.ContextMenuStripOptions
        Me.Controls.Add(Me.LabelDate)
        Me.Controls.Add(Me.LabelTime)
        Me.HideOnClose = True
        Me.Name = "ClockDock"
        Me.ContextMenuStripOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LabelTime As System.Windows.Forms.Label
    Friend WithEvents LabelDate As System.Windows.Forms.Label
    Friend WithEvents TimerTick As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStripOptions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CountdownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearCountdownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
