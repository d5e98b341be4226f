''' <summary>
''' Start-up choice from a list (mode, studio, show, director). The stored choice and whether to
''' ask at every start live in the [xscreen] section under the keys the caller names, as the
''' XScreen settings page keeps them. When allowDefault is set, "Remember my choice" stores the
''' chosen item as the default and stops the prompting.
''' </summary>
Public Class DialogSelectList

    Private ReadOnly _DefaultIniKey As String
    Private ReadOnly _PromptIniKey As String

    Public Sub New(ByVal title As String, ByVal allowDefault As Boolean, ByVal defaultIniKey As String, ByVal promptIniKey As String)
        InitializeComponent()
        Me.Text = title
        CheckBoxDefault.Visible = allowDefault
        _DefaultIniKey = defaultIniKey
        _PromptIniKey = promptIniKey
    End Sub

    ''' <summary>
    ''' True when the settings ask for the prompt at every start.
    ''' </summary>
    Public ReadOnly Property Prompt() As Boolean
        Get
            Return IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", _PromptIniKey, String.Empty).ToLowerInvariant = "true"
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored default ("" when none) and, when the list holds it, selects it.
    ''' </summary>
    Public Function CheckForDefaultValue() As String
        Dim value As String = IniFile.GetIniSetting(Globals.SettingsInifile, "xscreen", _DefaultIniKey, String.Empty)
        Dim index As Integer = ListBox1.Items.IndexOf(value)
        If index >= 0 Then ListBox1.SelectedIndex = index
        Return value
    End Function

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        If ListBox1.SelectedItem Is Nothing Then Return
        If CheckBoxDefault.Visible AndAlso CheckBoxDefault.Checked Then
            IniFile.SaveIniSetting(Globals.SettingsInifile, "xscreen", _DefaultIniKey, ListBox1.SelectedItem.ToString)
            IniFile.SaveIniSetting(Globals.SettingsInifile, "xscreen", _PromptIniKey, "false")
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox1.DoubleClick
        OK_Button.PerformClick()
    End Sub

End Class
