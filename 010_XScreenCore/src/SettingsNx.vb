Class SettingsNx
    ''' <summary>
    ''' Every control stays Nothing until InitializeComponent runs, so it must come first.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
