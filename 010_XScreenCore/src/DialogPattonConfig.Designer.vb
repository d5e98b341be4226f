<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class DialogPattonConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogPattonConfig))
        Me.ListViewScan = New System.Windows.Forms.ListView
        Me.ColumnHeaderIP = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderProduct = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderVersion = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageStatus = New System.Windows.Forms.TabPage
        Me.ButtonLoadConfig = New System.Windows.Forms.Button
        Me.ListViewStatus = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ButtonStatus = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.MaskedTextBoxStatus4 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBoxStatus3 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBoxStatus2 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBoxStatus1 = New System.Windows.Forms.MaskedTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TabPageFind = New System.Windows.Forms.TabPage
        Me.LabelProgress = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBoxPassword = New System.Windows.Forms.TextBox
        Me.TextBoxUsername = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.ButtonScan = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.MaskedTextBox5 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBox4 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBox3 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBox2 = New System.Windows.Forms.MaskedTextBox
        Me.MaskedTextBox1 = New System.Windows.Forms.MaskedTextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPageStatus.SuspendLayout()
        Me.TabPageFind.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewScan
        '
        Me.ListViewScan.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderIP, Me.ColumnHeaderProduct, Me.ColumnHeaderVersion})
        resources.ApplyResources(Me.ListViewScan, "ListViewScan")
        Me.ListViewScan.Name = "ListViewScan"
        Me.ListViewScan.ShowItemToolTips = True
        Me.ListViewScan.UseCompatibleStateImageBehavior = False
        Me.ListViewScan.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderIP
        '
        resources.ApplyResources(Me.ColumnHeaderIP, "ColumnHeaderIP")
        '
        'ColumnHeaderProduct
        '
        resources.ApplyResources(Me.ColumnHeaderProduct, "ColumnHeaderProduct")
        '
        'ColumnHeaderVersion
        '
        resources.ApplyResources(Me.ColumnHeaderVersion, "ColumnHeaderVersion")
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageStatus)
        Me.TabControl1.Controls.Add(Me.TabPageFind)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPageStatus
        '
        Me.TabPageStatus.Controls.Add(Me.ButtonLoadConfig)
        Me.TabPageStatus.Controls.Add(Me.ListViewStatus)
        Me.TabPageStatus.Controls.Add(Me.ButtonStatus)
        Me.TabPageStatus.Controls.Add(Me.Label9)
        Me.TabPageStatus.Controls.Add(Me.Label10)
        Me.TabPageStatus.Controls.Add(Me.Label11)
        Me.TabPageStatus.Controls.Add(Me.MaskedTextBoxStatus4)
        Me.TabPageStatus.Controls.Add(Me.MaskedTextBoxStatus3)
        Me.TabPageStatus.Controls.Add(Me.MaskedTextBoxStatus2)
        Me.TabPageStatus.Controls.Add(Me.MaskedTextBoxStatus1)
        Me.TabPageStatus.Controls.Add(Me.Label12)
        resources.ApplyResources(Me.TabPageStatus, "TabPageStatus")
        Me.TabPageStatus.Name = "TabPageStatus"
        Me.TabPageStatus.UseVisualStyleBackColor = True
        '
        'ButtonLoadConfig
        '
        resources.ApplyResources(Me.ButtonLoadConfig, "ButtonLoadConfig")
        Me.ButtonLoadConfig.Name = "ButtonLoadConfig"
        Me.ButtonLoadConfig.UseVisualStyleBackColor = True
        '
        'ListViewStatus
        '
        Me.ListViewStatus.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        resources.ApplyResources(Me.ListViewStatus, "ListViewStatus")
        Me.ListViewStatus.Name = "ListViewStatus"
        Me.ListViewStatus.ShowItemToolTips = True
        Me.ListViewStatus.UseCompatibleStateImageBehavior = False
        Me.ListViewStatus.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ButtonStatus
        '
        resources.ApplyResources(Me.ButtonStatus, "ButtonStatus")
        Me.ButtonStatus.Name = "ButtonStatus"
        Me.ButtonStatus.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'MaskedTextBoxStatus4
        '
        resources.ApplyResources(Me.MaskedTextBoxStatus4, "MaskedTextBoxStatus4")
        Me.MaskedTextBoxStatus4.Name = "MaskedTextBoxStatus4"
        '
        'MaskedTextBoxStatus3
        '
        resources.ApplyResources(Me.MaskedTextBoxStatus3, "MaskedTextBoxStatus3")
        Me.MaskedTextBoxStatus3.Name = "MaskedTextBoxStatus3"
        '
        'MaskedTextBoxStatus2
        '
        resources.ApplyResources(Me.MaskedTextBoxStatus2, "MaskedTextBoxStatus2")
        Me.MaskedTextBoxStatus2.Name = "MaskedTextBoxStatus2"
        '
        'MaskedTextBoxStatus1
        '
        resources.ApplyResources(Me.MaskedTextBoxStatus1, "MaskedTextBoxStatus1")
        Me.MaskedTextBoxStatus1.Name = "MaskedTextBoxStatus1"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'TabPageFind
        '
        Me.TabPageFind.Controls.Add(Me.LabelProgress)
        Me.TabPageFind.Controls.Add(Me.Label8)
        Me.TabPageFind.Controls.Add(Me.TextBoxPassword)
        Me.TabPageFind.Controls.Add(Me.TextBoxUsername)
        Me.TabPageFind.Controls.Add(Me.Label7)
        Me.TabPageFind.Controls.Add(Me.Label6)
        Me.TabPageFind.Controls.Add(Me.ButtonScan)
        Me.TabPageFind.Controls.Add(Me.Label5)
        Me.TabPageFind.Controls.Add(Me.Label4)
        Me.TabPageFind.Controls.Add(Me.Label3)
        Me.TabPageFind.Controls.Add(Me.Label2)
        Me.TabPageFind.Controls.Add(Me.MaskedTextBox5)
        Me.TabPageFind.Controls.Add(Me.MaskedTextBox4)
        Me.TabPageFind.Controls.Add(Me.MaskedTextBox3)
        Me.TabPageFind.Controls.Add(Me.MaskedTextBox2)
        Me.TabPageFind.Controls.Add(Me.MaskedTextBox1)
        Me.TabPageFind.Controls.Add(Me.Label1)
        Me.TabPageFind.Controls.Add(Me.ListViewScan)
        resources.ApplyResources(Me.TabPageFind, "TabPageFind")
        Me.TabPageFind.Name = "TabPageFind"
        Me.TabPageFind.UseVisualStyleBackColor = True
        '
        'LabelProgress
        '
        resources.ApplyResources(Me.LabelProgress, "LabelProgress")
        Me.LabelProgress.Name = "LabelProgress"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'TextBoxPassword
        '
        resources.ApplyResources(Me.TextBoxPassword, "TextBoxPassword")
        Me.TextBoxPassword.Name = "TextBoxPassword"
        '
        'TextBoxUsername
        '
        resources.ApplyResources(Me.TextBoxUsername, "TextBoxUsername")
        Me.TextBoxUsername.Name = "TextBoxUsername"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'ButtonScan
        '
        resources.ApplyResources(Me.ButtonScan, "ButtonScan")
        Me.ButtonScan.Name = "ButtonScan"
        Me.ButtonScan.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'MaskedTextBox5
        '
        resources.ApplyResources(Me.MaskedTextBox5, "MaskedTextBox5")
        Me.MaskedTextBox5.Name = "MaskedTextBox5"
        '
        'MaskedTextBox4
        '
        resources.ApplyResources(Me.MaskedTextBox4, "MaskedTextBox4")
        Me.MaskedTextBox4.Name = "MaskedTextBox4"
        '
        'MaskedTextBox3
        '
        resources.ApplyResources(Me.MaskedTextBox3, "MaskedTextBox3")
        Me.MaskedTextBox3.Name = "MaskedTextBox3"
        '
        'MaskedTextBox2
        '
        resources.ApplyResources(Me.MaskedTextBox2, "MaskedTextBox2")
        Me.MaskedTextBox2.Name = "MaskedTextBox2"
        '
        'MaskedTextBox1
        '
        resources.ApplyResources(Me.MaskedTextBox1, "MaskedTextBox1")
        Me.MaskedTextBox1.Name = "MaskedTextBox1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'DialogPattonConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogPattonConfig"
        Me.ShowInTaskbar = False
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageStatus.ResumeLayout(False)
        Me.TabPageStatus.PerformLayout()
        Me.TabPageFind.ResumeLayout(False)
        Me.TabPageFind.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListViewScan As System.Windows.Forms.ListView
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageFind As System.Windows.Forms.TabPage
    Friend WithEvents MaskedTextBox1 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPageStatus As System.Windows.Forms.TabPage
    Friend WithEvents ButtonScan As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBox5 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBox4 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBox3 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBox2 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeaderIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderProduct As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents LabelProgress As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents MaskedTextBoxStatus4 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxStatus3 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxStatus2 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxStatus1 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ListViewStatus As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonStatus As System.Windows.Forms.Button
    Friend WithEvents ButtonLoadConfig As System.Windows.Forms.Button
End Class
