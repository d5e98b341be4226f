Partial Class DialogCallerHistory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lvHistory As System.Windows.Forms.ListView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderLocation As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderPoint As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderDirection As System.Windows.Forms.ColumnHeader


    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogCallerHistory))
        Me.lvHistory = New System.Windows.Forms.ListView()
        Me.ColumnHeaderDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderLocation = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderDirection = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderPoint = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderPrize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ButtonDial = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.GroupBoxShowType = New System.Windows.Forms.GroupBox()
        Me.RadioButtonByName = New System.Windows.Forms.RadioButton()
        Me.RadioButtonByNumber = New System.Windows.Forms.RadioButton()
        Me.GroupBoxShowType.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvHistory
        '
        resources.ApplyResources(Me.lvHistory, "lvHistory")
        Me.lvHistory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderDate, Me.ColumnHeaderName, Me.ColumnHeaderLocation, Me.ColumnHeaderDirection, Me.ColumnHeaderPoint, Me.ColumnHeaderNumber, Me.ColumnHeaderPrize})
        Me.lvHistory.FullRowSelect = True
        Me.lvHistory.Name = "lvHistory"
        Me.lvHistory.UseCompatibleStateImageBehavior = False
        Me.lvHistory.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderDate
        '
        resources.ApplyResources(Me.ColumnHeaderDate, "ColumnHeaderDate")
        '
        'ColumnHeaderName
        '
        resources.ApplyResources(Me.ColumnHeaderName, "ColumnHeaderName")
        '
        'ColumnHeaderLocation
        '
        resources.ApplyResources(Me.ColumnHeaderLocation, "ColumnHeaderLocation")
        '
        'ColumnHeaderDirection
        '
        resources.ApplyResources(Me.ColumnHeaderDirection, "ColumnHeaderDirection")
        '
        'ColumnHeaderPoint
        '
        resources.ApplyResources(Me.ColumnHeaderPoint, "ColumnHeaderPoint")
        '
        'ColumnHeaderNumber
        '
        resources.ApplyResources(Me.ColumnHeaderNumber, "ColumnHeaderNumber")
        '
        'ColumnHeaderPrize
        '
        resources.ApplyResources(Me.ColumnHeaderPrize, "ColumnHeaderPrize")
        '
        'ButtonDial
        '
        resources.ApplyResources(Me.ButtonDial, "ButtonDial")
        Me.ButtonDial.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonDial.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.ButtonDial.Name = "ButtonDial"
        Me.ButtonDial.UseVisualStyleBackColor = False
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonClose.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = False
        '
        'GroupBoxShowType
        '
        resources.ApplyResources(Me.GroupBoxShowType, "GroupBoxShowType")
        Me.GroupBoxShowType.Controls.Add(Me.RadioButtonByName)
        Me.GroupBoxShowType.Controls.Add(Me.RadioButtonByNumber)
        Me.GroupBoxShowType.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxShowType.Name = "GroupBoxShowType"
        Me.GroupBoxShowType.TabStop = False
        '
        'RadioButtonByName
        '
        resources.ApplyResources(Me.RadioButtonByName, "RadioButtonByName")
        Me.RadioButtonByName.Name = "RadioButtonByName"
        Me.RadioButtonByName.TabStop = True
        Me.RadioButtonByName.UseVisualStyleBackColor = True
        '
        'RadioButtonByNumber
        '
        resources.ApplyResources(Me.RadioButtonByNumber, "RadioButtonByNumber")
        Me.RadioButtonByNumber.Name = "RadioButtonByNumber"
        Me.RadioButtonByNumber.TabStop = True
        Me.RadioButtonByNumber.UseVisualStyleBackColor = True
        '
        'DialogCallerHistory
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBoxShowType)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonDial)
        Me.Controls.Add(Me.lvHistory)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogCallerHistory"
        Me.ShowInTaskbar = False
        Me.GroupBoxShowType.ResumeLayout(False)
        Me.GroupBoxShowType.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonDial As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents ColumnHeaderPrize As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBoxShowType As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonByName As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonByNumber As System.Windows.Forms.RadioButton
End Class
