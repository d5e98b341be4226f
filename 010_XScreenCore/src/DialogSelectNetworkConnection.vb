''' <summary>
''' Closes with OK or Cancel as its DialogResult, and enables OK only while exactly one ListView1
''' item is selected.
''' </summary>
Public Class DialogSelectNetworkConnection

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        ' Zero or several selected items disable OK.
        OK_Button.Enabled = ListView1.SelectedItems.Count = 1
    End Sub
End Class
