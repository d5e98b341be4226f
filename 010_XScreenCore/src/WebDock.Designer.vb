<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WebDock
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WebDock))
        Me.WebBrowser = New System.Windows.Forms.WebBrowser()
        Me.TextBoxUrl = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanelWeb = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanelWeb.SuspendLayout()
        Me.SuspendLayout()
        '
        'WebBrowser
        '
        resources.ApplyResources(Me.WebBrowser, "WebBrowser")
        Me.WebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser.Name = "WebBrowser"
        Me.WebBrowser.ScriptErrorsSuppressed = True
        Me.WebBrowser.Url = New System.Uri("about:blank", System.UriKind.Absolute)
        '
        'TextBoxUrl
        '
        resources.ApplyResources(Me.TextBoxUrl, "TextBoxUrl")
        Me.TextBoxUrl.Name = "TextBoxUrl"
        '
        'TableLayoutPanelWeb
        '
        resources.ApplyResources(Me.TableLayoutPanelWeb, "TableLayoutPanelWeb")
        Me.TableLayoutPanelWeb.Controls.Add(Me.TextBoxUrl, 0, 1)
        Me.TableLayoutPanelWeb.Controls.Add(Me.WebBrowser, 0, 0)
        Me.TableLayoutPanelWeb.Name = "TableLayoutPanelWeb"
        '
        'WebDock
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanelWeb)
        Me.HideOnClose = True
        Me.Name = "WebDock"
        Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.DockBottomAutoHide
        Me.TableLayoutPanelWeb.ResumeLayout(False)
        Me.TableLayoutPanelWeb.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents TextBoxUrl As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanelWeb As System.Windows.Forms.TableLayoutPanel
End Class
