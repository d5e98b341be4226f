<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormCallAlertLevel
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.ButtonBanned = New System.Windows.Forms.Button
        Me.ButtonWarning = New System.Windows.Forms.Button
        Me.ButtonClear = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonBanned, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonWarning, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonClear, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(151, 53)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ButtonBanned
        '
        Me.ButtonBanned.AccessibleName = "Banned"
        Me.ButtonBanned.AutoSize = True
        Me.ButtonBanned.FlatAppearance.BorderSize = 0
        Me.ButtonBanned.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBanned.Image = My.Resources.Resources.forbidden48
        Me.ButtonBanned.Location = New System.Drawing.Point(53, 3)
        Me.ButtonBanned.Name = "ButtonBanned"
        Me.ButtonBanned.Size = New System.Drawing.Size(44, 47)
        Me.ButtonBanned.TabIndex = 2
        Me.ButtonBanned.Tag = "2"
        Me.ButtonBanned.UseVisualStyleBackColor = True
        '
        'ButtonWarning
        '
        Me.ButtonWarning.AccessibleName = "Warning"
        Me.ButtonWarning.AutoSize = True
        Me.ButtonWarning.FlatAppearance.BorderSize = 0
        Me.ButtonWarning.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonWarning.Image = My.Resources.Resources.warning48
        Me.ButtonWarning.Location = New System.Drawing.Point(3, 3)
        Me.ButtonWarning.Name = "ButtonWarning"
        Me.ButtonWarning.Size = New System.Drawing.Size(44, 47)
        Me.ButtonWarning.TabIndex = 0
        Me.ButtonWarning.Tag = "1"
        Me.ButtonWarning.UseVisualStyleBackColor = True
        '
        'ButtonClear
        '
        Me.ButtonClear.AccessibleName = "None"
        Me.ButtonClear.AutoSize = True
        Me.ButtonClear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonClear.FlatAppearance.BorderSize = 0
        Me.ButtonClear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonClear.Image = My.Resources.Resources.category_none
        Me.ButtonClear.Location = New System.Drawing.Point(103, 3)
        Me.ButtonClear.Name = "ButtonClear"
        Me.ButtonClear.Size = New System.Drawing.Size(45, 47)
        Me.ButtonClear.TabIndex = 1
        Me.ButtonClear.Tag = "0"
        Me.ButtonClear.UseVisualStyleBackColor = True
        '
        'FormCallAlertLevel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(151, 53)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCallAlertLevel"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonWarning As System.Windows.Forms.Button
    Friend WithEvents ButtonClear As System.Windows.Forms.Button
    Friend WithEvents ButtonBanned As System.Windows.Forms.Button

End Class
