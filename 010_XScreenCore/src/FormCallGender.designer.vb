<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCallGender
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCallGender))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.ButtonFemale = New System.Windows.Forms.Button
        Me.ButtonMale = New System.Windows.Forms.Button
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
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonFemale, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonMale, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonClear, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(169, 62)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ButtonFemale
        '
        Me.ButtonFemale.AccessibleName = "Female"
        Me.ButtonFemale.AutoSize = True
        Me.ButtonFemale.FlatAppearance.BorderSize = 0
        Me.ButtonFemale.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFemale.Image = CType(resources.GetObject("ButtonFemale.Image"), System.Drawing.Image)
        Me.ButtonFemale.Location = New System.Drawing.Point(59, 3)
        Me.ButtonFemale.Name = "ButtonFemale"
        Me.ButtonFemale.Size = New System.Drawing.Size(50, 54)
        Me.ButtonFemale.TabIndex = 4
        Me.ButtonFemale.Tag = "2"
        Me.ButtonFemale.UseVisualStyleBackColor = True
        '
        'ButtonMale
        '
        Me.ButtonMale.AccessibleName = "Male"
        Me.ButtonMale.AutoSize = True
        Me.ButtonMale.FlatAppearance.BorderSize = 0
        Me.ButtonMale.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonMale.Image = CType(resources.GetObject("ButtonMale.Image"), System.Drawing.Image)
        Me.ButtonMale.Location = New System.Drawing.Point(3, 3)
        Me.ButtonMale.Name = "ButtonMale"
        Me.ButtonMale.Size = New System.Drawing.Size(50, 54)
        Me.ButtonMale.TabIndex = 3
        Me.ButtonMale.Tag = "1"
        Me.ButtonMale.UseVisualStyleBackColor = True
        '
        'ButtonClear
        '
        Me.ButtonClear.AccessibleName = "None"
        Me.ButtonClear.AutoSize = True
        Me.ButtonClear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonClear.FlatAppearance.BorderSize = 0
        Me.ButtonClear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonClear.Image = My.Resources.Resources.category_none
        Me.ButtonClear.Location = New System.Drawing.Point(115, 3)
        Me.ButtonClear.Name = "ButtonClear"
        Me.ButtonClear.Size = New System.Drawing.Size(51, 56)
        Me.ButtonClear.TabIndex = 2
        Me.ButtonClear.Tag = "0"
        Me.ButtonClear.UseVisualStyleBackColor = True
        '
        'FormCallGender
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(169, 62)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCallGender"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonClear As System.Windows.Forms.Button
    Friend WithEvents ButtonFemale As System.Windows.Forms.Button
    Friend WithEvents ButtonMale As System.Windows.Forms.Button
End Class
