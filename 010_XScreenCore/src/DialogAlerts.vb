''' <summary>
''' Dialog for managing alert levels on phone numbers. On load it fills the level combo with Warning
''' (key 1) and Banned (key 2), selects Warning, then lists every alert from Data.Alert.GetAll with
''' its number and level text. Adding stores the typed number at the selected level; the combo
''' item's Key is cast directly to PhonecallRecord.AlertType. The other button sets each checked
''' number's level to None rather than deleting it. Every change reloads the list. Under
''' Licensing.Lite the add group is disabled once five or more alerts are listed. OK closes with an
''' OK result.
''' </summary>
Public Class DialogAlerts

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogAlerts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ComboBoxAlertLevel.Items.Add(New ComboItem(1, PhonecallRecord.GetAlertLevelText(PhonecallRecord.AlertType.Warning)))
        ComboBoxAlertLevel.Items.Add(New ComboItem(2, PhonecallRecord.GetAlertLevelText(PhonecallRecord.AlertType.Banned)))
        ComboBoxAlertLevel.SelectedIndex = 0

        RefreshAlerts()

    End Sub

    Private Class ComboItem
        Public Key As Integer
        Public Text As String

        Sub New(ByVal key As Integer, ByVal text As String)
            Me.Key = key
            Me.Text = text
        End Sub

        Overrides Function ToString() As String
            Return Text
        End Function

    End Class

    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click

        Data.Alert.UpdateAlertLevel(Me.TextBoxNumber.Text, CType(CType(ComboBoxAlertLevel.SelectedItem, ComboItem).Key, PhonecallRecord.AlertType))

        RefreshAlerts()

    End Sub

    Private Sub RefreshAlerts()

        Me.ListView1.Items.Clear()
        Dim lvi As ListViewItem

        For Each dr As DataRow In XScreen.Core.Data.Alert.GetAll.Rows
            lvi = Me.ListView1.Items.Add(CStr(dr("number")))
            lvi.SubItems.Add(PhonecallRecord.GetAlertLevelText(CType(CInt(dr("AlertLevel")), PhonecallRecord.AlertType)))
        Next

        GroupBoxAdd.Enabled = Not (Licensing.Lite AndAlso Me.ListView1.Items.Count >= 5)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        For Each lvi As ListViewItem In Me.ListView1.CheckedItems
            Data.Alert.UpdateAlertLevel(lvi.Text, PhonecallRecord.AlertType.None)
        Next

        RefreshAlerts()

    End Sub
End Class
