' Lets the user choose or type a layout name, listing the *.soloLayout files in the common
' application data folder without their extension. Typing and list selection keep each other in
' sync. Characters not allowed in file names are kept out of the text box. OK is enabled only for
' a non-empty name, and asks before reusing a listed name.
Imports System.IO
Imports VelroTo.Common

Public Class DialogSaveLayout

    Sub New()
        InitializeComponent()
        Dim layouts() As String = Directory.GetFiles(Log.CommonApplicationData, "*.soloLayout")
        For Each sLayout As String In layouts
            Dim fi As New FileInfo(sLayout)
            ' The extension is cut from the name, so "Main.soloLayout" (15 characters, extension
            ' 11) becomes "Main".
            ListBoxLayouts.Items.Add(fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length))
        Next

    End Sub


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If ListBoxLayouts.FindStringExact(TextBoxLayoutname.Text) >= 0 Then
            ' The typed name matches a saved layout, in any letter case. Answering No keeps the
            ' dialog open.
            If BBMessageBox.Show(String.Format(My.Resources.LayoutReplace, TextBoxLayoutname.Text), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TextBoxLayoutname_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxLayoutname.KeyPress
        Select Case e.KeyChar
            ' KeyPress sees only typed keys, so pasted text is cleaned in TextChanged instead.
            Case "\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBoxLayoutname_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxLayoutname.TextChanged
        ' Characters not allowed in Windows file names are also removed when pasted.
        If TextBoxLayoutname.Text.IndexOfAny("\/:*?""<>|".ToCharArray()) >= 0 Then
            ' Splitting on the forbidden characters and joining with nothing removes them, so
            ' "a:b?c" becomes "abc". Setting Text raises TextChanged again, and that pass runs the
            ' list sync, so this pass returns.
            TextBoxLayoutname.Text = String.Join("", TextBoxLayoutname.Text.Split("\/:*?""<>|".ToCharArray()))
            ' Replacing Text resets the caret, so it is put back at the end.
            TextBoxLayoutname.SelectionStart = TextBoxLayoutname.Text.Length
            Return
        End If
        ' An exact match is selected in the list; OK asks about any match, in any letter case.
        If ListBoxLayouts.Items.Contains(TextBoxLayoutname.Text) Then
            ' Setting Text selects the matching item, which raises SelectedIndexChanged. That
            ' handler writes back the same text, so the two handlers do not loop.
            ListBoxLayouts.Text = TextBoxLayoutname.Text
        Else
            ListBoxLayouts.SelectedIndex = -1
        End If
        If TextBoxLayoutname.Text.Length > 0 Then
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If
    End Sub

    Private Sub ListBoxLayouts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxLayouts.SelectedIndexChanged
        If ListBoxLayouts.SelectedIndex >= 0 Then
            TextBoxLayoutname.Text = ListBoxLayouts.Text
        End If
    End Sub
End Class
