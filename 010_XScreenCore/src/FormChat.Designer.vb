<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormChat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormChat))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.TextBoxChat = New System.Windows.Forms.TextBox
        Me.DataGridViewChat = New System.Windows.Forms.DataGridView
        Me.ColumnTime = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnMessage = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ButtonSend = New System.Windows.Forms.Button
        CType(Me.DataGridViewChat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBoxChat
        '
        resources.ApplyResources(Me.TextBoxChat, "TextBoxChat")
        Me.TextBoxChat.Name = "TextBoxChat"
        '
        'DataGridViewChat
        '
        Me.DataGridViewChat.AllowUserToAddRows = False
        Me.DataGridViewChat.AllowUserToDeleteRows = False
        Me.DataGridViewChat.AllowUserToResizeColumns = False
        Me.DataGridViewChat.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.DataGridViewChat.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        resources.ApplyResources(Me.DataGridViewChat, "DataGridViewChat")
        Me.DataGridViewChat.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewChat.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridViewChat.BackgroundColor = System.Drawing.Color.White
        Me.DataGridViewChat.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DataGridViewChat.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewChat.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnTime, Me.ColumnName, Me.ColumnMessage})
        Me.DataGridViewChat.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridViewChat.MultiSelect = False
        Me.DataGridViewChat.Name = "DataGridViewChat"
        Me.DataGridViewChat.ReadOnly = True
        Me.DataGridViewChat.RowHeadersVisible = False
        Me.DataGridViewChat.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewChat.ShowEditingIcon = False
        '
        'ColumnTime
        '
        Me.ColumnTime.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnTime.FillWeight = 1.0!
        resources.ApplyResources(Me.ColumnTime, "ColumnTime")
        Me.ColumnTime.Name = "ColumnTime"
        Me.ColumnTime.ReadOnly = True
        Me.ColumnTime.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColumnName
        '
        Me.ColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnName.FillWeight = 1.0!
        resources.ApplyResources(Me.ColumnName, "ColumnName")
        Me.ColumnName.Name = "ColumnName"
        Me.ColumnName.ReadOnly = True
        Me.ColumnName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColumnMessage
        '
        Me.ColumnMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.ColumnMessage, "ColumnMessage")
        Me.ColumnMessage.Name = "ColumnMessage"
        Me.ColumnMessage.ReadOnly = True
        Me.ColumnMessage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ButtonSend
        '
        resources.ApplyResources(Me.ButtonSend, "ButtonSend")
        Me.ButtonSend.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonSend.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.ButtonSend.ForeColor = System.Drawing.Color.White
        Me.ButtonSend.Image = Global.XScreen.Core.My.Resources.Resources.message
        Me.ButtonSend.Name = "ButtonSend"
        Me.ButtonSend.UseVisualStyleBackColor = False
        '
        'FormChat
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonSend)
        Me.Controls.Add(Me.DataGridViewChat)
        Me.Controls.Add(Me.TextBoxChat)
        Me.HideOnClose = True
        Me.Name = "FormChat"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockBottomAutoHide
        CType(Me.DataGridViewChat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxChat As System.Windows.Forms.TextBox
    Friend WithEvents DataGridViewChat As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnMessage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ButtonSend As System.Windows.Forms.Button
End Class
