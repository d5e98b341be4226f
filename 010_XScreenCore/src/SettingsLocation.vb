Option Strict On
Option Explicit On

Public Class SettingsLocation
    ''' <summary>
    ''' Stays True until the Load handler runs, so selection changes raised before then leave the
    ''' prefix fields and minimum length untouched.
    ''' </summary>
    Private _Loading As Boolean = True

    Private Sub ComboBoxCountryCode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxCountryCode.SelectedIndexChanged
        If Not _Loading Then
            ' Only country codes 1, 44 and 61 have presets. Any other value leaves the current
            ' prefixes and minimum length as they are.
            Select Case ComboBoxCountryCode.Text
                Case "1"
                    TextBoxInternationalCode.Text = "011"
                    TextBoxLongDistanceCode.Text = "1"
                    NumericUpDownMinimumLookupLength.Value = 7
                Case "44"
                    TextBoxInternationalCode.Text = "00"
                    TextBoxLongDistanceCode.Text = "0"
                    NumericUpDownMinimumLookupLength.Value = 6
                Case "61"
                    TextBoxInternationalCode.Text = "0011"
                    TextBoxLongDistanceCode.Text = "0"
                    NumericUpDownMinimumLookupLength.Value = 7
            End Select
            ' Setting the fields above already raises their change handlers. This call still
            ' refreshes the result when none of the preset values differ from what was there.
            TestNumber()
        End If
    End Sub

    ''' <summary>
    ''' Fires on typed text as well as on selection, and ignores _Loading, so the test result
    ''' follows every edit.
    ''' </summary>
    Private Sub ComboBoxCountryCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxCountryCode.TextChanged
        TestNumber()
    End Sub

    Private Sub TextBoxInternationalCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxInternationalCode.TextChanged
        TestNumber()
    End Sub

    Private Sub TextBoxLongDistanceCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxLongDistanceCode.TextChanged
        TestNumber()
    End Sub

    Private Sub NumericUpDownMinimumLookupLength_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownMinimumLookupLength.ValueChanged
        TestNumber()
    End Sub

    Private Sub TextBoxAreaCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxAreaCode.TextChanged
        TestNumber()
    End Sub

    Private Sub TextBoxTestNumber_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxTestNumber.TextChanged
        TestNumber()
    End Sub

    ''' <summary>
    ''' Builds the full number from the test entry and the current prefixes, then looks up its
    ''' location. Each change handler calls it to keep the result labels current.
    ''' </summary>
    Friend Sub TestNumber()
        Try
            Dim tempNumber As String = Core.Data.Locations.GetFullNumber(TextBoxTestNumber.Text, TextBoxInternationalCode.Text, ComboBoxCountryCode.Text, TextBoxLongDistanceCode.Text, TextBoxAreaCode.Text)
            LabelInboundNumber.Text = tempNumber
            ' Clearing both labels first stops a result from an earlier input staying visible when
            ' this run stops early.
            LabelInternationalNumber.Text = ""
            LabelLocation.Text = ""
            If String.IsNullOrEmpty(tempNumber) Then
                LabelInboundNumber.Text = My.Resources.SettingsLocationTestNoNumber
            ElseIf tempNumber.Length < NumericUpDownMinimumLookupLength.Value Then
                ' Runs when the full number is shorter than the minimum. For example, a 6-digit
                ' number with a minimum of 7 shows the too-short message, and no lookup is made.
                LabelLocation.Text = My.Resources.SettingsLocationTestTooShort
            Else
                ' The area code is converted first because the international number is built from
                ' it.
                Dim tempAreaCode As String = Core.Data.Locations.GetInternationalAreaCode(ComboBoxCountryCode.Text, TextBoxLongDistanceCode.Text, TextBoxAreaCode.Text)
                Dim tempNumberInternational As String = Core.Data.Locations.GetInternationalNumber(tempNumber, ComboBoxCountryCode.Text, TextBoxInternationalCode.Text, TextBoxLongDistanceCode.Text, tempAreaCode)
                ' The "+" is added only for display. The location lookup below gets the number
                ' without it.
                LabelInternationalNumber.Text = "+" & tempNumberInternational
                LabelLocation.Text = Core.Data.Locations.GetInternationalLocation(tempNumberInternational, True)
            End If
        Catch ex As Exception
            ' Any failure in the lookup calls ends up here. It replaces the location with an error
            ' message instead of letting the exception escape the change handler.
            LabelLocation.Text = My.Resources.SettingsLocationTestError
        End Try
    End Sub

    Private Sub SettingsLocation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _Loading = False
    End Sub

End Class
