''' <summary>
''' Names a saved export. Filename is the .soloExport file for the typed title in the folder where
''' DialogExport lists saved exports; saving under an existing title replaces that export.
''' </summary>
Public Class DialogExportSave

    Public ReadOnly Property Filename() As String
        Get
            Return IO.Path.Combine(Log.CommonApplicationData, txtTitle.Text.Trim & ".soloExport")
        End Get
    End Property

    Private Sub txtTitle_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtTitle.KeyPress
        ' Characters not allowed in Windows file names are dropped, as in DialogSaveLayout.
        If "\/:*?""<>|".IndexOf(e.KeyChar) >= 0 Then e.Handled = True
    End Sub

    Private Sub txtTitle_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTitle.TextChanged
        ' Characters not allowed in Windows file names are also removed when pasted.
        If txtTitle.Text.IndexOfAny("\/:*?""<>|".ToCharArray()) >= 0 Then
            txtTitle.Text = String.Join("", txtTitle.Text.Split("\/:*?""<>|".ToCharArray()))
            txtTitle.SelectionStart = txtTitle.Text.Length
            Return
        End If
        OK_Button.Enabled = txtTitle.Text.Trim.Length > 0
    End Sub

End Class
