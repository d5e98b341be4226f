''' <summary>
''' Lets the user choose an image file and preview how it will look in an ImageDock window. The
''' browse handler writes the chosen path into TextBoxImageLocation, and the preview handler reads
''' that path and the checked size-mode radio button to set up a modal ImageDock in preview mode.
''' </summary>
Public Class SettingsImage

    Private Sub ButtonImageBrowse_Click(ByVal sender As Object, _
                                        ByVal e As EventArgs) Handles ButtonImageBrowse.Click
        Using oFileDialog As OpenFileDialog = New OpenFileDialog()
            oFileDialog.Filter = My.Resources.BrowserImage

            ' On cancel the existing path is left as it was.
            If oFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

                TextBoxImageLocation.Text = oFileDialog.FileName

            End If

        End Using

    End Sub

    Private Sub ButtonPreviewImageDock_Click(ByVal sender As Object, _
                                             ByVal e As EventArgs) Handles ButtonPreviewImageDock.Click

        Dim oPreviewImageDock As ImageDock = New ImageDock()

        oPreviewImageDock.Enabled = True
        ' If no radio button is checked, the picture box keeps its default size mode.
        If RadioButtonNormal.Checked = True Then
            oPreviewImageDock.PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.Normal
        ElseIf RadioButtonStretchImage.Checked = True Then
            oPreviewImageDock.PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.StretchImage
        ElseIf RadioCenterImage.Checked = True Then
            oPreviewImageDock.PictureBoxImageViewer.SizeMode = PictureBoxSizeMode.CenterImage
        End If
        oPreviewImageDock.PreviewImage = TextBoxImageLocation.Text
        oPreviewImageDock.PreviewMode = True
        oPreviewImageDock.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        oPreviewImageDock.Dispose()

    End Sub

End Class
