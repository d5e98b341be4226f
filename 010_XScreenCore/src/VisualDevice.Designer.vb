<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VisualDevice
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VisualDevice))
        Me.TableLayoutPanelCall = New System.Windows.Forms.TableLayoutPanel
        Me.PictureBoxLevel = New System.Windows.Forms.PictureBox
        Me.LabelLocation4 = New System.Windows.Forms.Label
        Me.LabelLocation3 = New System.Windows.Forms.Label
        Me.LabelLocation2 = New System.Windows.Forms.Label
        Me.LabelName4 = New System.Windows.Forms.Label
        Me.LabelName3 = New System.Windows.Forms.Label
        Me.LabelName2 = New System.Windows.Forms.Label
        Me.LabelLinenumber = New System.Windows.Forms.Label
        Me.LabelName1 = New System.Windows.Forms.Label
        Me.LabelLocation1 = New System.Windows.Forms.Label
        Me.LabelCodec = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBoxEditWav = New System.Windows.Forms.PictureBox
        Me.PictureBoxConference = New System.Windows.Forms.PictureBox
        Me.LabelIdle = New System.Windows.Forms.Label
        Me.TableLayoutPanelCall.SuspendLayout()
        CType(Me.PictureBoxLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxEditWav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxConference, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanelCall
        '
        Me.TableLayoutPanelCall.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.TableLayoutPanelCall, "TableLayoutPanelCall")
        Me.TableLayoutPanelCall.Controls.Add(Me.PictureBoxLevel, 6, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLocation4, 5, 1)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLocation3, 4, 1)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLocation2, 3, 1)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelName4, 5, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelName3, 4, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelName2, 3, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLinenumber, 0, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelName1, 2, 0)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelLocation1, 2, 1)
        Me.TableLayoutPanelCall.Controls.Add(Me.LabelCodec, 1, 1)
        Me.TableLayoutPanelCall.Controls.Add(Me.PictureBox1, 1, 0)
        Me.TableLayoutPanelCall.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TableLayoutPanelCall.Name = "TableLayoutPanelCall"
        '
        'PictureBoxLevel
        '
        resources.ApplyResources(Me.PictureBoxLevel, "PictureBoxLevel")
        Me.PictureBoxLevel.BackColor = System.Drawing.Color.Black
        Me.PictureBoxLevel.Name = "PictureBoxLevel"
        Me.TableLayoutPanelCall.SetRowSpan(Me.PictureBoxLevel, 2)
        Me.PictureBoxLevel.TabStop = False
        '
        'LabelLocation4
        '
        Me.LabelLocation4.AutoEllipsis = True
        Me.LabelLocation4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelLocation4, "LabelLocation4")
        Me.LabelLocation4.Name = "LabelLocation4"
        Me.LabelLocation4.UseMnemonic = False
        '
        'LabelLocation3
        '
        Me.LabelLocation3.AutoEllipsis = True
        Me.LabelLocation3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelLocation3, "LabelLocation3")
        Me.LabelLocation3.Name = "LabelLocation3"
        Me.LabelLocation3.UseMnemonic = False
        '
        'LabelLocation2
        '
        Me.LabelLocation2.AutoEllipsis = True
        Me.LabelLocation2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelLocation2, "LabelLocation2")
        Me.LabelLocation2.Name = "LabelLocation2"
        Me.LabelLocation2.UseMnemonic = False
        '
        'LabelName4
        '
        Me.LabelName4.AutoEllipsis = True
        Me.LabelName4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelName4, "LabelName4")
        Me.LabelName4.Name = "LabelName4"
        Me.LabelName4.UseMnemonic = False
        '
        'LabelName3
        '
        Me.LabelName3.AutoEllipsis = True
        Me.LabelName3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelName3, "LabelName3")
        Me.LabelName3.Name = "LabelName3"
        Me.LabelName3.UseMnemonic = False
        '
        'LabelName2
        '
        Me.LabelName2.AutoEllipsis = True
        Me.LabelName2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelName2, "LabelName2")
        Me.LabelName2.Name = "LabelName2"
        Me.LabelName2.UseMnemonic = False
        '
        'LabelLinenumber
        '
        Me.LabelLinenumber.BackColor = System.Drawing.Color.Gray
        resources.ApplyResources(Me.LabelLinenumber, "LabelLinenumber")
        Me.LabelLinenumber.Name = "LabelLinenumber"
        Me.TableLayoutPanelCall.SetRowSpan(Me.LabelLinenumber, 2)
        '
        'LabelName1
        '
        Me.LabelName1.AutoEllipsis = True
        Me.LabelName1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelName1, "LabelName1")
        Me.LabelName1.Name = "LabelName1"
        Me.LabelName1.UseMnemonic = False
        '
        'LabelLocation1
        '
        Me.LabelLocation1.AutoEllipsis = True
        Me.LabelLocation1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelLocation1, "LabelLocation1")
        Me.LabelLocation1.Name = "LabelLocation1"
        Me.LabelLocation1.UseMnemonic = False
        '
        'LabelCodec
        '
        resources.ApplyResources(Me.LabelCodec, "LabelCodec")
        Me.LabelCodec.AutoEllipsis = True
        Me.LabelCodec.Name = "LabelCodec"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.hd_logo
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'PictureBoxEditWav
        '
        resources.ApplyResources(Me.PictureBoxEditWav, "PictureBoxEditWav")
        Me.PictureBoxEditWav.BackColor = System.Drawing.Color.Transparent
        Me.PictureBoxEditWav.Image = My.Resources.Resources.oszillograph
        Me.PictureBoxEditWav.Name = "PictureBoxEditWav"
        Me.PictureBoxEditWav.TabStop = False
        '
        'PictureBoxConference
        '
        resources.ApplyResources(Me.PictureBoxConference, "PictureBoxConference")
        Me.PictureBoxConference.BackColor = System.Drawing.Color.Transparent
        Me.PictureBoxConference.Image = My.Resources.Resources.phone_conference_f02
        Me.PictureBoxConference.Name = "PictureBoxConference"
        Me.PictureBoxConference.TabStop = False
        '
        'LabelIdle
        '
        resources.ApplyResources(Me.LabelIdle, "LabelIdle")
        Me.LabelIdle.AutoEllipsis = True
        Me.LabelIdle.BackColor = System.Drawing.Color.Transparent
        Me.LabelIdle.Name = "LabelIdle"
        Me.LabelIdle.UseMnemonic = False
        '
        'VisualDevice
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LimeGreen
        Me.BackgroundImage = My.Resources.Resources.lines_BG
        Me.Controls.Add(Me.PictureBoxEditWav)
        Me.Controls.Add(Me.PictureBoxConference)
        Me.Controls.Add(Me.TableLayoutPanelCall)
        Me.Controls.Add(Me.LabelIdle)
        Me.DoubleBuffered = True
        Me.Name = "VisualDevice"
        Me.TableLayoutPanelCall.ResumeLayout(False)
        CType(Me.PictureBoxLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxEditWav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxConference, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanelCall As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelLinenumber As System.Windows.Forms.Label
    Friend WithEvents LabelName1 As System.Windows.Forms.Label
    Friend WithEvents LabelLocation1 As System.Windows.Forms.Label
    Friend WithEvents PictureBoxEditWav As System.Windows.Forms.PictureBox
    Friend WithEvents LabelLocation4 As System.Windows.Forms.Label
    Friend WithEvents LabelLocation3 As System.Windows.Forms.Label
    Friend WithEvents LabelLocation2 As System.Windows.Forms.Label
    Friend WithEvents LabelName4 As System.Windows.Forms.Label
    Friend WithEvents LabelName3 As System.Windows.Forms.Label
    Friend WithEvents LabelName2 As System.Windows.Forms.Label
    Friend WithEvents PictureBoxConference As System.Windows.Forms.PictureBox
    Friend WithEvents LabelIdle As System.Windows.Forms.Label
    Friend WithEvents LabelCodec As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxLevel As System.Windows.Forms.PictureBox
End Class
