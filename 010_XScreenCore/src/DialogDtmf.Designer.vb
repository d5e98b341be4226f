<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogDtmf
    Inherits System.Windows.Forms.Form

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
        Me.FlowLayoutPanelKeys = New System.Windows.Forms.FlowLayoutPanel
        Me.SuspendLayout()
        '
        'FlowLayoutPanelKeys
        '
        Me.FlowLayoutPanelKeys.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanelKeys.Name = "FlowLayoutPanelKeys"
        '
        'DialogDtmf
        '
        Me.ClientSize = New System.Drawing.Size(168, 188)
        Me.Controls.Add(Me.FlowLayoutPanelKeys)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogDtmf"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DTMF"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanelKeys As System.Windows.Forms.FlowLayoutPanel
End Class
