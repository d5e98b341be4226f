''' <summary>
''' Layout page of the settings dialog ([layout] in the ini file, loaded and saved by
''' DialogSettings). Moving the spacing slider reports the new padding at once, as
''' GenericEventArgs(Of Byte), so the main tool bar can follow it.
''' </summary>
Public Class SettingsLayout

    Public Event MainButtonRightPaddingChanged As EventHandler

    Public Sub New()
        InitializeComponent()
        ' Each box gets its caption on the left.
        Dim captions() As String = {"Maximum lines", "Device height", "Device width", "Line height", "Line width", "Button spacing"}
        Dim boxes() As Control = {TextBoxMaxLines, TextBoxDeviceHeight, TextBoxDeviceWidth, TextBoxLineHeight, TextBoxLineWidth, TrackBarAdjustButtonSpacing}
        For i As Integer = 0 To boxes.Length - 1
            Dim caption As New Label
            caption.AutoSize = True
            caption.Text = captions(i)
            caption.Location = New Point(10, boxes(i).Top + 3)
            groupBoxSettings.Controls.Add(caption)
        Next
    End Sub

    Private Sub TrackBarAdjustButtonSpacing_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBarAdjustButtonSpacing.ValueChanged
        RaiseEvent MainButtonRightPaddingChanged(Me, New GenericEventArgs(Of Byte)(CByte(TrackBarAdjustButtonSpacing.Value)))
    End Sub

End Class
