''' <summary>
''' Asks for the password that guards dialling a restricted number. ShowDialog returns the text
''' entered, or "" when the dialog is cancelled.
''' </summary>
Public Class DialogPassword

    Public Shadows Function ShowDialog() As String
        If MyBase.ShowDialog() = DialogResult.OK Then Return TextBoxPassword.Text
        Return String.Empty
    End Function

End Class
