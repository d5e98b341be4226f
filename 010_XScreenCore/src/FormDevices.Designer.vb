<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDevices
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDevices))
        Me.FlowLayoutPanelDevices = New System.Windows.Forms.FlowLayoutPanel
        Me.SuspendLayout()
        '
        'FlowLayoutPanelDevices
        '
        resources.ApplyResources(Me.FlowLayoutPanelDevices, "FlowLayoutPanelDevices")
        Me.FlowLayoutPanelDevices.BackColor = System.Drawing.Color.Transparent
        Me.FlowLayoutPanelDevices.Name = "FlowLayoutPanelDevices"
        '
        'FormDevices
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CloseButton = False
        Me.Controls.Add(Me.FlowLayoutPanelDevices)
        Me.HideOnClose = True
        Me.Name = "FormDevices"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockBottom
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanelDevices As System.Windows.Forms.FlowLayoutPanel
End Class
