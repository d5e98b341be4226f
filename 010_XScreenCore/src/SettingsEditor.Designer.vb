<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsEditor))
        Me.groupBoxSettings = New System.Windows.Forms.GroupBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.ButtonEditorBrowse = New System.Windows.Forms.Button()
        Me.TextBoxExternalEditorArguments = New System.Windows.Forms.TextBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.TextBoxExternalEditor = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.groupBoxSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBoxSettings
        '
        Me.groupBoxSettings.Controls.Add(Me.Label69)
        Me.groupBoxSettings.Controls.Add(Me.ButtonEditorBrowse)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxExternalEditorArguments)
        Me.groupBoxSettings.Controls.Add(Me.Label70)
        Me.groupBoxSettings.Controls.Add(Me.TextBoxExternalEditor)
        Me.groupBoxSettings.Controls.Add(Me.Label71)
        Me.groupBoxSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSettings.Location = New System.Drawing.Point(13, 5)
        Me.groupBoxSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Name = "groupBoxSettings"
        Me.groupBoxSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.groupBoxSettings.Size = New System.Drawing.Size(394, 260)
        Me.groupBoxSettings.TabIndex = 41
        Me.groupBoxSettings.TabStop = False
        Me.groupBoxSettings.Text = "Editor Settings"
        '
        'Label69
        '
        Me.Label69.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label69.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label69.Location = New System.Drawing.Point(140, 70)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(242, 146)
        Me.Label69.TabIndex = 20
        Me.Label69.Text = resources.GetString("Label69.Text")
        '
        'ButtonEditorBrowse
        '
        Me.ButtonEditorBrowse.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.ButtonEditorBrowse.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ButtonEditorBrowse.Location = New System.Drawing.Point(356, 19)
        Me.ButtonEditorBrowse.Name = "ButtonEditorBrowse"
        Me.ButtonEditorBrowse.Size = New System.Drawing.Size(26, 23)
        Me.ButtonEditorBrowse.TabIndex = 19
        Me.ButtonEditorBrowse.Text = "..."
        Me.ButtonEditorBrowse.UseVisualStyleBackColor = True
        '
        'TextBoxExternalEditorArguments
        '
        Me.TextBoxExternalEditorArguments.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxExternalEditorArguments.Location = New System.Drawing.Point(143, 47)
        Me.TextBoxExternalEditorArguments.MaxLength = 50
        Me.TextBoxExternalEditorArguments.Name = "TextBoxExternalEditorArguments"
        Me.TextBoxExternalEditorArguments.Size = New System.Drawing.Size(239, 20)
        Me.TextBoxExternalEditorArguments.TabIndex = 17
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label70.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label70.Location = New System.Drawing.Point(9, 50)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(60, 14)
        Me.Label70.TabIndex = 18
        Me.Label70.Text = "Arguments"
        '
        'TextBoxExternalEditor
        '
        Me.TextBoxExternalEditor.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TextBoxExternalEditor.Location = New System.Drawing.Point(143, 21)
        Me.TextBoxExternalEditor.MaxLength = 50
        Me.TextBoxExternalEditor.Name = "TextBoxExternalEditor"
        Me.TextBoxExternalEditor.Size = New System.Drawing.Size(207, 20)
        Me.TextBoxExternalEditor.TabIndex = 15
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label71.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label71.Location = New System.Drawing.Point(9, 24)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(34, 14)
        Me.Label71.TabIndex = 16
        Me.Label71.Text = "Editor"
        '
        'SettingsEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.groupBoxSettings)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "SettingsEditor"
        Me.Size = New System.Drawing.Size(421, 284)
        Me.groupBoxSettings.ResumeLayout(False)
        Me.groupBoxSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents ButtonEditorBrowse As System.Windows.Forms.Button
    Friend WithEvents TextBoxExternalEditorArguments As System.Windows.Forms.TextBox
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents TextBoxExternalEditor As System.Windows.Forms.TextBox
    Friend WithEvents Label71 As System.Windows.Forms.Label

End Class
