''' <summary>The application's message box: the same overloads as MessageBox.Show.</summary>
Public NotInheritable Class BBMessageBox
    Private Sub New()
    End Sub

    Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
        Return Show(Nothing, text, caption, buttons, icon)
    End Function

    Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
        Return MessageBox.Show(owner, text, caption, buttons, icon)
    End Function

    Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
        Return MessageBox.Show(text, caption, buttons, icon, defaultButton)
    End Function

    Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton, options As MessageBoxOptions) As DialogResult
        Return MessageBox.Show(text, caption, buttons, icon, defaultButton, options)
    End Function
End Class
