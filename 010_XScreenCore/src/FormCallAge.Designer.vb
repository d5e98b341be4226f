<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormCallAge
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
        Me.TextBoxAge = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'TextBoxAge
        '
        Me.TextBoxAge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxAge.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold)
        Me.TextBoxAge.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxAge.MaxLength = 3
        Me.TextBoxAge.Name = "TextBoxAge"
        Me.TextBoxAge.Size = New System.Drawing.Size(84, 38)
        Me.TextBoxAge.TabIndex = 0
        Me.TextBoxAge.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FormCallAge
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(84, 35)
        Me.ControlBox = False
        Me.Controls.Add(Me.TextBoxAge)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCallAge"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxAge As System.Windows.Forms.TextBox
End Class
