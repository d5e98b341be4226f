''' <summary>
''' Lets the user choose a file in an open-file dialog whose filter comes from a resource string; on
''' OK the chosen path replaces TextBoxExternalEditor's text, and cancelling leaves that text
''' unchanged.
''' </summary>
Public Class SettingsEditor

    Private Sub ButtonEditorBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonEditorBrowse.Click
        Using o = New OpenFileDialog
            o.Filter = My.Resources.BrowserAudioEditor
            If o.ShowDialog = Windows.Forms.DialogResult.OK Then TextBoxExternalEditor.Text = o.FileName
        End Using
    End Sub

    Private Sub Label71_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label71.Click

    End Sub

    Private Sub TextBoxExternalEditor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxExternalEditor.TextChanged

    End Sub

End Class
