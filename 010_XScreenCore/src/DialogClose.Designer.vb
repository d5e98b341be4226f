Partial Class DialogClose
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonQuit As System.Windows.Forms.Button
    Friend WithEvents LabelCloseInfo As System.Windows.Forms.Label
    Friend WithEvents ButtonReconnect As System.Windows.Forms.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogClose))
        Me.ButtonQuit = New System.Windows.Forms.Button()
        Me.ButtonReconnect = New System.Windows.Forms.Button()
        Me.LabelCloseInfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ButtonQuit
        '
        Me.ButtonQuit.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.ButtonQuit, "ButtonQuit")
        Me.ButtonQuit.Name = "ButtonQuit"
        Me.ButtonQuit.UseVisualStyleBackColor = False
        '
        'ButtonReconnect
        '
        Me.ButtonReconnect.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.ButtonReconnect.FlatAppearance.BorderColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.ButtonReconnect, "ButtonReconnect")
        Me.ButtonReconnect.Name = "ButtonReconnect"
        Me.ButtonReconnect.UseVisualStyleBackColor = False
        '
        'LabelCloseInfo
        '
        resources.ApplyResources(Me.LabelCloseInfo, "LabelCloseInfo")
        Me.LabelCloseInfo.Name = "LabelCloseInfo"
        '
        'DialogClose
        '
        Me.AcceptButton = Me.ButtonQuit
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.LabelCloseInfo)
        Me.Controls.Add(Me.ButtonReconnect)
        Me.Controls.Add(Me.ButtonQuit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogClose"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class
