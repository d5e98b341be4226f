<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageDock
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageDock))
        Me.PictureBoxImageViewer = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBoxImageViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBoxImageViewer
        '
        resources.ApplyResources(Me.PictureBoxImageViewer, "PictureBoxImageViewer")
        Me.PictureBoxImageViewer.Name = "PictureBoxImageViewer"
        Me.PictureBoxImageViewer.TabStop = False
        '
        'ImageDock
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PictureBoxImageViewer)
        Me.HideOnClose = True
        Me.Name = "ImageDock"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockBottomAutoHide
        CType(Me.PictureBoxImageViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBoxImageViewer As System.Windows.Forms.PictureBox
End Class
