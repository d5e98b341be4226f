' Settings form for web options: one button opens the default URL after checking it is filled in,
' and the refresh-interval controls follow a checkbox, synced once on load.
Imports VelroTo.Common

Public Class SettingsWeb

    Private Sub ButtonTestUrlInBrowser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestUrlInBrowser.Click
        If String.IsNullOrEmpty(TextBoxDefaultUrl.Text) Then
            BBMessageBox.Show(String.Format(My.Resources.SelectValidGeneric, "URL"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' The URL string is passed to the shell, which opens it with its default handler,
            ' usually the browser.
            Process.Start(TextBoxDefaultUrl.Text)
        End If
    End Sub

    Private Sub CheckBoxEnableRefreshInterval_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxEnableRefreshInterval.CheckedChanged
        LabelRefreshInterval.Enabled = CheckBoxEnableRefreshInterval.Checked
        NumericUpDownRefreshInterval.Enabled = CheckBoxEnableRefreshInterval.Checked
        LabelRefreshIntervalInfo.Enabled = CheckBoxEnableRefreshInterval.Checked
    End Sub

    Private Sub SettingsWeb_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs the handler at load so the controls match the checkbox's initial state. The handler
        ' never reads sender or e, so passing Nothing is harmless.
        Call CheckBoxEnableRefreshInterval_CheckedChanged(Nothing, Nothing)
    End Sub
End Class
