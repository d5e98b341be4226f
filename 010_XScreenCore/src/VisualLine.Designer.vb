<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VisualLine
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VisualLine))
        Me.TableLayoutPanelCall = New System.Windows.Forms.TableLayoutPanel
        Me.LabelLinenumber = New System.Windows.Forms.Label
        Me.LabelTime = New System.Windows.Forms.Label
        Me.LabelName = New System.Windows.Forms.Label
        Me.LabelLocation = New System.Windows.Forms.Label
        Me.LabelStatus = New System.Windows.Forms.Label
        Me.LabelPoint = New System.Windows.Forms.Label
        Me.LabelIdle = New System.Windows.Forms.Label
        Me.LabelLocked = New System.Windows.Forms.Label
        Me.TableLayoutPanelCall.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanelCall
        '
        Me.TableLayoutPanelCall.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.TableLayoutPanelCall, "TableLayoutPanelCall")
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLinenumber, 0, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelTime, 3, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelName, 2, 1)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLocation, 2, 2)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelStatus, 2, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelPoint, 1, 0)
        Me.TableLayoutPanelCall.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TableLayoutPanelCall.Name = "TableLayoutPanelCall"
        '
        'LabelLinenumber
        '
        Me.LabelLinenumber.AutoEllipsis = True
        Me.LabelLinenumber.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.LabelLinenumber, "LabelLinenumber")
        Me.LabelLinenumber.Name = "LabelLinenumber"
        Me.TableLayoutPanelCall.SetRowSpan(Me.LabelLinenumber, 3)
        Me.LabelLinenumber.UseMnemonic = False
        '
        'LabelTime
        '
        Me.LabelTime.AutoEllipsis = True
        Me.LabelTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelTime, "LabelTime")
        Me.LabelTime.Name = "LabelTime"
        Me.LabelTime.UseMnemonic = False
        '
        'LabelName
        '
        Me.LabelName.AutoEllipsis = True
        Me.LabelName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanelCall.SetColumnSpan(Me.LabelName, 2)
        resources.ApplyResources(Me.LabelName, "LabelName")
        Me.LabelName.Name = "LabelName"
        Me.LabelName.UseMnemonic = False
        '
        'LabelLocation
        '
        Me.LabelLocation.AutoEllipsis = True
        Me.LabelLocation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanelCall.SetColumnSpan(Me.LabelLocation, 2)
        resources.ApplyResources(Me.LabelLocation, "LabelLocation")
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.UseMnemonic = False
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoEllipsis = True
        Me.LabelStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelStatus, "LabelStatus")
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.UseMnemonic = False
        '
        'LabelPoint
        '
        Me.LabelPoint.AutoEllipsis = True
        Me.LabelPoint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelPoint, "LabelPoint")
        Me.LabelPoint.Name = "LabelPoint"
        Me.TableLayoutPanelCall.SetRowSpan(Me.LabelPoint, 3)
        Me.LabelPoint.UseMnemonic = False
        '
        'LabelIdle
        '
        resources.ApplyResources(Me.LabelIdle, "LabelIdle")
        Me.LabelIdle.AutoEllipsis = True
        Me.LabelIdle.BackColor = System.Drawing.Color.Transparent
        Me.LabelIdle.Name = "LabelIdle"
        Me.LabelIdle.UseMnemonic = False
        '
        'LabelLocked
        '
        resources.ApplyResources(Me.LabelLocked, "LabelLocked")
        Me.LabelLocked.BackColor = System.Drawing.Color.Transparent
        Me.LabelLocked.Image = My.Resources.Resources.lock_small
        Me.LabelLocked.Name = "LabelLocked"
        '
        'VisualLine
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.BackgroundImage = My.Resources.Resources.lines_BG
        Me.Controls.Add(Me.LabelLocked)
        Me.Controls.Add(Me.TableLayoutPanelCall)
        Me.Controls.Add(Me.LabelIdle)
        Me.DoubleBuffered = True
        Me.Name = "VisualLine"
        Me.TableLayoutPanelCall.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanelCall As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelLinenumber As System.Windows.Forms.Label
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents LabelPoint As System.Windows.Forms.Label
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents LabelTime As System.Windows.Forms.Label
    Friend WithEvents LabelIdle As System.Windows.Forms.Label
    Friend WithEvents LabelLocked As System.Windows.Forms.Label

End Class
