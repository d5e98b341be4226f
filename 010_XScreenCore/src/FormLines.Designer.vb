<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLines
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLines))
        Me.FlowLayoutPanelLines = New System.Windows.Forms.FlowLayoutPanel()
        Me.Timer_LineTime = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_LineRing = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'FlowLayoutPanelLines
        '
        resources.ApplyResources(Me.FlowLayoutPanelLines, "FlowLayoutPanelLines")
        Me.FlowLayoutPanelLines.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanelLines.Name = "FlowLayoutPanelLines"
        '
        'Timer_LineTime
        '
        Me.Timer_LineTime.Enabled = True
        Me.Timer_LineTime.Interval = 1000
        '
        'Timer_LineRing
        '
        Me.Timer_LineRing.Enabled = True
        Me.Timer_LineRing.Interval = 200
        '
        'FormLines
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CloseButton = False
        Me.Controls.Add(Me.FlowLayoutPanelLines)
        Me.HideOnClose = True
        Me.Name = "FormLines"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.Document
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FlowLayoutPanelLines As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Timer_LineTime As System.Windows.Forms.Timer
    Friend WithEvents Timer_LineRing As System.Windows.Forms.Timer
End Class
