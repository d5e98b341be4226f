' Settings panel for the XScreen call provider, backed by the settings ini file and, when IsBuddy
' is set, by CoreClientData. The constructor fills the call-provider list and reads the address
' and password. One of the two Initialise overloads stores either the studio and show maps or the
' show and director maps, then runs the shared Initialise. That method loads the other values and
' turns controls on or off by IsBuddy and Globals.CallProvider. Finally it sets IsInitialised.
' PopDrop fills each combo box and selects the stored value, and for Vx-type providers the show
' list follows the selected studio through PopDefaultVxShow.
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports System.Collections.Generic
Imports PhoneBOX.Audio.MediaSuite
Imports PhoneBOX.Audio.AudioControl
Imports XScreen.Core.Data


Public Class SettingsXScreen

    ''' <summary>
    ''' Keyed by studio name, which PopDefaultVxShow looks up with the studio combo text; the inner
    ''' values are that studio's show names.
    ''' </summary>
    Private _VxShows As Dictionary(Of String, Dictionary(Of Integer, String))
    ''' <summary>
    ''' Only the values are listed, so they must match the keys of _VxShows for the show lookup to
    ''' succeed.
    ''' </summary>
    Private _VxStudios As Dictionary(Of String, String)
    ''' <summary>
    ''' Only the keys are listed as show names, while for directors only the values are listed.
    ''' </summary>
    Private _NxShows As Dictionary(Of String, String)
    Private _NxDirectors As Dictionary(Of String, String)

    Private _isInitialised As Boolean = False
    Public Sub New()
        InitializeComponent()

        'Override default call provider due to that strange VX bug.
        ComboBoxCallProvider.Items.Clear()
        ComboBoxCallProvider.Items.AddRange(New String() {"NX", "iQ", "VX", "HX6"})

        ' Upper-cased so a stored "nx", or the "nx" default, matches the "NX" item.
        Dim cp As String = IniFile.GetIniSetting(SettingsInifile, "xscreen", "callprovider", "nx").ToUpper

        'Override for strange VX bug
        If cp.StartsWith("IQ") Then
            ' Any value starting with IQ, such as "IQ2", selects the single "iQ" item.
            ComboBoxCallProvider.SelectedItem = "iQ"
        Else
            ComboBoxCallProvider.SelectedItem = cp
        End If

        TextBoxCallProviderIP.Text = IniFile.GetIniSetting(SettingsInifile, "xscreen", "address", "")
        textPassword.Text = IniFile.GetIniSetting(SettingsInifile, "xscreen", "password", String.Empty)
    End Sub

    ''' <summary>
    ''' Vx, iQ and HX6 overload; the studio map may be Nothing, which the studio branch tolerates.
    ''' </summary>
    Public Sub Initialise(ByVal studios As Dictionary(Of String, String), ByVal shows As Dictionary(Of String, Dictionary(Of Integer, String)))

        _VxStudios = studios
        _VxShows = shows
        Initialise()
    End Sub

    ''' <summary>
    ''' Nx overload; when the provider is Nx it must be used, since that branch reads _NxShows.Keys
    ''' and _NxDirectors.Values directly.
    ''' </summary>
    Public Sub Initialise(ByVal shows As Dictionary(Of String, String), ByVal directors As Dictionary(Of String, String))

        _NxShows = shows
        _NxDirectors = directors


        Initialise()
    End Sub

    Public Sub Initialise()

        ' This compare is case-sensitive, so a stored "true" leaves the box unchecked.
        checkBoxPromptShow.Checked = (IniFile.GetIniSetting(SettingsInifile, "xscreen", "promptshow", String.Empty) = "True")

        If IsBuddy Then
            TextBoxOutboundDialPrefix.Text = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "outbounddialprefix", String.Empty)
            ' Value is held to 0–50 here and 0–4000 for the delay; a value outside, or non-numeric
            ' text, throws.
            NumericUpDownDialPrefixCharLength.Value = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "dialprefixcharlength", "0")
            NumericUpDownDialDelay.Value = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "postlinebuttonpause", Globals.POST_LINE_BUTTON_PAUSE)

            ' Steps later in Initialise can turn controls on again; PopDefaultVxShow enables
            ' comboBoxDefaultShow whenever a studio is selected.
            GroupBoxCallProvider.Enabled = False
            comboBoxDefaultShow.Enabled = False
            comboBoxDefaultStudio.Enabled = False
            checkBoxPromptShow.Enabled = False
            checkBoxPromptStudio.Enabled = False

        Else
            TextBoxOutboundDialPrefix.Text = IniFile.GetIniSetting(SettingsInifile, "xscreen", "outbounddialprefix", String.Empty)
            NumericUpDownDialPrefixCharLength.Value = IniFile.GetIniSetting(SettingsInifile, "xscreen", "dialprefixcharlength", "0")
            NumericUpDownDialDelay.Value = IniFile.GetIniSetting(SettingsInifile, "xscreen", "postlinebuttonpause", Globals.POST_LINE_BUTTON_PAUSE)
        End If


        Select Case Globals.CallProvider

            Case IApplicationType.CallProvider.Nx

                comboBoxDefaultStudio.Enabled = False
                checkBoxPromptStudio.Enabled = False
                ' The director list gets the NXTalent resource string appended after the names.
                PopDrop(comboBoxDefaultShow, _NxShows.Keys, IniFile.GetIniSetting(SettingsInifile, "xscreen", "defaultshow", String.Empty))
                PopDrop(comboBoxDefaultDirector, _NxDirectors.Values, IniFile.GetIniSetting(SettingsInifile, "xscreen", "defaultdirector", String.Empty), My.Resources.NXTalent)
                ' Lower-cased first, so "True" and "TRUE" both check the box.
                checkBoxPromptDirector.Checked = (IniFile.GetIniSetting(SettingsInifile, "xscreen", "promptdirector", String.Empty).ToLower = "true")
                SetModeValues()

            Case IApplicationType.CallProvider.Vx, IApplicationType.CallProvider.iQ, IApplicationType.CallProvider.HX6
                comboBoxDefaultDirector.Enabled = False
                checkBoxPromptDirector.Enabled = False

                ' Without studios the studio combo stays empty with index -1, so PopDefaultVxShow
                ' below disables the show combo.
                If Not _VxStudios Is Nothing Then
                    PopDrop(comboBoxDefaultStudio, _VxStudios.Values, IniFile.GetIniSetting(SettingsInifile, "xscreen", "defaultstudio", String.Empty))
                End If

                checkBoxPromptStudio.Checked = (IniFile.GetIniSetting(SettingsInifile, "xscreen", "promptstudio", String.Empty) = "True")

                ' Must follow the studio fill because it reads the selected studio.
                PopDefaultVxShow()
                SetModeValues()

            Case IApplicationType.CallProvider.Solo
                ' Solo disables the whole panel and skips SetModeValues, yet IsInitialised is
                ' still set below.
                Me.Enabled = False

        End Select

        If ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
            InitVoipSettingsSection()
        End If

        _isInitialised = True

    End Sub

    ''' <summary>
    ''' The stored defaultmode is selected only if it equals one of these three resource strings
    ''' exactly.
    ''' </summary>
    Private Sub SetModeValues()
        Dim values As New List(Of String)
        values.Add(My.Resources.ModeFullControl)
        values.Add(My.Resources.ModeProducer)
        values.Add(My.Resources.ModeScreener)
        PopDrop(comboBoxDeviceMode, values, IniFile.GetIniSetting(SettingsInifile, "xscreen", "defaultmode", String.Empty))

        checkBoxPromptDeviceMode.Checked = (IniFile.GetIniSetting(SettingsInifile, "xscreen", "promptmode", String.Empty).ToLowerInvariant = "true")
    End Sub

    Public ReadOnly Property IsInitialised() As Boolean
        Get
            Return _isInitialised
        End Get
    End Property


    Private Sub InitVoipSettingsSection()
        Try

            ' Lite with Nx disables the group and every child control, and returns before any
            ' audio devices are enumerated.
            If Licensing.Lite AndAlso Globals.CallProvider = IApplicationType.CallProvider.Nx Then
                GroupBoxVoIP.Enabled = False
                For Each c As Control In GroupBoxVoIP.Controls
                    c.Enabled = False
                Next
                Exit Sub
            End If

            Dim waveInDevices As Dictionary(Of String, WaveInDeviceInfo) = PhoneBOX.Audio.MediaSuite.Helper.GetWaveInDeviceChannels(Nothing)
            Dim waveOutDevices As Dictionary(Of String, WaveOutDeviceInfo) = PhoneBOX.Audio.MediaSuite.Helper.GetWaveOutDeviceChannels(Nothing)


            ComboBoxVOIPIn.Items.Clear()
            ' With zero devices this declares an empty array, so nothing is added.
            Dim iL(waveInDevices.Count - 1) As String
            waveInDevices.Keys.CopyTo(iL, 0)
            ComboBoxVOIPIn.Items.AddRange(iL)

            ' A stored device name that is no longer present leaves no selection.
            ComboBoxVOIPIn.SelectedItem = IniFile.GetIniSetting(SettingsInifile, "xscreen", "softphonein", String.Empty)

            ComboBoxVOIPOut.Items.Clear()
            Dim oL(waveOutDevices.Count - 1) As String
            waveOutDevices.Keys.CopyTo(oL, 0)
            ComboBoxVOIPOut.Items.AddRange(oL)


            ComboBoxVOIPOut.SelectedItem = IniFile.GetIniSetting(SettingsInifile, "xscreen", "softphoneout", String.Empty)

            ' CBool accepts "true" or "false" in any case; other text throws and lands in the
            ' Catch, which disables the whole group.
            CheckBoxVoipEnabled.Checked = CBool(IniFile.GetIniSetting(SettingsInifile, "xscreen", "softphoneenabled", "false"))

            ' Called directly because setting Checked to the value it already has raises no
            ' CheckedChanged, and the labels and combos would not match.
            CheckBoxVoipEnabled_CheckedChanged(Nothing, Nothing)

        Catch ex As Exception

            GroupBoxVoIP.Enabled = False

            Log.General.WriteError("Failed to initialise VOIP section in XScreen settings section - {0}", ex.ToString)

        End Try

    End Sub

    Private Sub PopDrop(ByVal cb As ComboBox, ByVal list As ICollection, ByVal defaultV As String)
        PopDrop(cb, list, defaultV, Nothing)
    End Sub

    ''' <summary>
    ''' Empty lists give an empty array; a Nothing list throws inside the Try, which logs only the
    ''' message and may leave the combo cleared.
    ''' </summary>
    Private Sub PopDrop(ByVal cb As ComboBox, ByVal list As ICollection, ByVal defaultV As String, ByVal ExtraEntry As String)

        Try

            cb.Items.Clear()
            Dim l(list.Count - 1) As String
            list.CopyTo(l, 0)
            cb.Items.AddRange(l)

            If Not String.IsNullOrEmpty(ExtraEntry) Then cb.Items.Add(ExtraEntry)


            ' Selection is by equality with an item; an unmatched or empty default leaves
            ' SelectedIndex at -1.
            cb.SelectedItem = defaultV

        Catch ex As Exception
            Log.General.WriteError(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Delete or Backspace clears the choice, so no default is stored; the studio and director
    ''' boxes below do the same.
    ''' </summary>
    Private Sub comboBoxDefaultShow_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles comboBoxDefaultShow.KeyUp

        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            DirectCast(sender, ComboBox).SelectedIndex = -1
        End If

    End Sub

    Private Sub comboBoxDefaultStudio_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles comboBoxDefaultStudio.KeyUp

        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            DirectCast(sender, ComboBox).SelectedIndex = -1
        End If

    End Sub

    Private Sub comboBoxDefaultDirector_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles comboBoxDefaultDirector.KeyUp

        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            DirectCast(sender, ComboBox).SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Clearing the studio, for example with Delete, therefore disables the show combo.
    ''' </summary>
    Private Sub comboBoxDefaultStudio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboBoxDefaultStudio.SelectedIndexChanged
        PopDefaultVxShow()
    End Sub

    ''' <summary>
    ''' The show list is rebuilt from the studio's inner values each time. For example, studio "A"
    ''' mapped to {1:"Morning", 2:"Late"} lists "Morning" and "Late", and the stored defaultshow is
    ''' reselected only if it is one of them. A studio text that is not a key of _VxShows throws
    ''' KeyNotFoundException, which is not caught here.
    ''' </summary>
    Private Sub PopDefaultVxShow()

        If comboBoxDefaultStudio.SelectedIndex <> -1 Then
            comboBoxDefaultShow.Enabled = True
            Dim list(_VxShows(comboBoxDefaultStudio.Text).Count - 1) As String
            _VxShows(comboBoxDefaultStudio.Text).Values.CopyTo(list, 0)
            comboBoxDefaultShow.Items.Clear()
            comboBoxDefaultShow.Items.AddRange(list)
            comboBoxDefaultShow.SelectedItem = IniFile.GetIniSetting(SettingsInifile, "xscreen", "defaultshow", String.Empty)
        Else
            comboBoxDefaultShow.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Both labels and both device combos follow the checkbox, so the device choices can only be
    ''' edited while VoIP is enabled.
    ''' </summary>
    Private Sub CheckBoxVoipEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxVoipEnabled.CheckedChanged
        LabelVOIPIn.Enabled = CheckBoxVoipEnabled.Checked
        LabelVOIPOut.Enabled = CheckBoxVoipEnabled.Checked
        ComboBoxVOIPIn.Enabled = CheckBoxVoipEnabled.Checked
        ComboBoxVOIPOut.Enabled = CheckBoxVoipEnabled.Checked
    End Sub

End Class
