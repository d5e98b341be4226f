<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockableBarSolo
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStripBar = New System.Windows.Forms.ToolStrip
        Me.ToolStripButtonAcceptCalls = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripButtonDropCall = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonLockCall = New System.Windows.Forms.ToolStripButton
        Me.ToolStripBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripBar
        '
        Me.ToolStripBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonAcceptCalls, Me.ToolStripButtonDropCall, Me.ToolStripButtonLockCall, New System.Windows.Forms.ToolStripSeparator})
        Me.ToolStripBar.Name = "ToolStripBar"
        '
        'ToolStripButtonAcceptCalls
        '
        Me.ToolStripButtonAcceptCalls.Name = "ToolStripButtonAcceptCalls"
        Me.ToolStripButtonAcceptCalls.Text = "Accept calls"
        '
        'ToolStripButtonDropCall
        '
        Me.ToolStripButtonDropCall.CheckOnClick = True
        Me.ToolStripButtonDropCall.Name = "ToolStripButtonDropCall"
        Me.ToolStripButtonDropCall.Text = "Drop"
        '
        'ToolStripButtonLockCall
        '
        Me.ToolStripButtonLockCall.CheckOnClick = True
        Me.ToolStripButtonLockCall.Name = "ToolStripButtonLockCall"
        Me.ToolStripButtonLockCall.Text = "Lock"
        '
        'DockableBarSolo
        '
        Me.ClientSize = New System.Drawing.Size(420, 27)
        Me.Controls.Add(Me.ToolStripBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "DockableBarSolo"
        Me.ShowInTaskbar = False
        Me.Text = "XScreen"
        Me.TopMost = True
        Me.ToolStripBar.ResumeLayout(False)
        Me.ToolStripBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripBar As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonAcceptCalls As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripButtonDropCall As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonLockCall As System.Windows.Forms.ToolStripButton
End Class
