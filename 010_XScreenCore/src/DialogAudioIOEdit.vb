' Lets the user pick the audio input and output channel for one numbered device, or only the input
' for a music-on-hold source when moh is set. The constructor reads the current assignment through
' the supplied delegates, fills both combos with one entry per device channel and preselects the
' stored pair. OK_Button_Click checks the selections and writes quoted, comma-separated records to
' the "audio" section of Globals.SettingsInifile. Input mode and level are only carried through
' from the loaded parameters, and Cancel closes without saving.
Imports PhoneBOX.Audio
Imports PhoneBOX.Audio.AudioControl
Imports VelroTo.Common.Settings

Public Class DialogAudioIOEdit

    ''' <summary>
    ''' Appended to every ini key this dialog reads or writes, e.g. "5" gives "input5", "moh5" and
    ''' "device5buddy1".
    ''' </summary>
    Private _DeviceNumber As String
    Private _Moh As Boolean

    ''' <summary>
    ''' Replaced in the constructor by the loaded InputType and written back unchanged by
    ''' OK_Button_Click.
    ''' </summary>
    Private inputType As Integer = 1
    Private levelIn As Single
    Private levelOut As Single

    Public Sub New(ByVal deviceNumber As String, ByVal moh As Boolean, ByVal getDeviceParameters As DeviceParameters.GetDeviceParameters, ByVal getMohParameters As MohParameters.GetMohParameters, ByVal inputs As Dictionary(Of String, WaveInDeviceInfo), ByVal outputs As Dictionary(Of String, WaveOutDeviceInfo))

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        _DeviceNumber = deviceNumber
        _Moh = moh

        Dim inputDevice As String = Nothing
        Dim inputChannel As Integer
        Dim outputDevice As String = Nothing
        Dim outputChannel As Integer

        ' For MOH no output is read, so outputDevice stays Nothing and no output entry gets
        ' preselected.
        If _Moh Then
            Dim parameters As MohParameters = getMohParameters(deviceNumber)
            inputDevice = parameters.WaveIn
            inputChannel = parameters.WaveInChannel
            inputType = parameters.InputType
            levelIn = parameters.InputLevel
        Else
            Dim parameters As DeviceParameters = getDeviceParameters(deviceNumber)
            inputDevice = parameters.WaveIn
            inputChannel = parameters.WaveInChannel
            outputDevice = parameters.WaveOut
            outputChannel = parameters.WaveOutChannel
            inputType = parameters.InputType
            levelIn = parameters.InputLevel
        End If

        ' If no entry matches the stored device and channel, SelectedItem stays Nothing and OK
        ' asks the user to choose one.
        PopulateAudioCombo(ComboBoxInput, inputs, inputDevice, inputChannel)
        PopulateAudioCombo(ComboBoxOutput, outputs, outputDevice, outputChannel)

        If Globals.IsBuddy Then
            ' GetIniSetting falls back to 1, so the box starts checked unless the key, e.g.
            ' "device3master", holds another value.
            CheckBoxBuddy1.Checked = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "audio", "device" & deviceNumber & "master", 1) = 1
            CheckBoxBuddy1.Text = My.Resources.AudioIOShowOnMaster
        Else
            CheckBoxBuddy1.Checked = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "audio", "device" & deviceNumber & "buddy1", 1) = 1
        End If

        ' In MOH mode the output group is disabled and the buddy group hidden; OK_Button_Click
        ' only requires an output while ComboBoxOutput reports Enabled.
        GroupBoxOutput.Enabled = Not moh
        GroupBoxBuddies.Visible = Not moh
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' The stored input mode and level are written back unchanged.
        Dim level As Single = levelIn
        Dim inputMode As Integer = inputType

        Try
            ' Returning here keeps the dialog open with DialogResult unset, so the user can
            ' correct the choice.
            If ComboBoxInput.SelectedItem Is Nothing Then
                VelroTo.Common.BBMessageBox.Show(My.Resources.AudioIOSelectAnInput, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If ComboBoxOutput.Enabled Then
                If ComboBoxOutput.SelectedItem Is Nothing Then
                    VelroTo.Common.BBMessageBox.Show(My.Resources.AudioIOSelectAnOutput, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If

            ' Get input and output details.

            Dim inItem As WaveItem = DirectCast(ComboBoxInput.SelectedItem, WaveItem)

            ' The MOH record has the form "device",channel,mode,,"level", e.g. device "W1",
            ' channel 0, mode 1, level 0.5 gives "W1",0,1,,"0.5", under key "moh" plus the device
            ' number.
            If _Moh Then
                level = levelIn
                ' Save MOH input parameters.
                VelroTo.Common.Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "moh" & _DeviceNumber, String.Format("""{0}"",{1},{2},,""{3}"",", inItem.Device, inItem.Channel, inputMode, level))
            Else
                ' The cast holds because PopulateAudioCombo adds only WaveItem objects. The input
                ' record uses the MOH layout; the output record always writes mode 0 and level 0.
                Dim outItem As WaveItem = DirectCast(ComboBoxOutput.SelectedItem, WaveItem)

                ' Save the input paramaters.
                VelroTo.Common.Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "input" & _DeviceNumber, String.Format("""{0}"",{1},{2},,""{3}"",", inItem.Device, inItem.Channel, inputMode, level))

                ' Save the output parameters.
                VelroTo.Common.Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "output" & _DeviceNumber, String.Format("""{0}"",{1},0,,""{2}"",", outItem.Device, outItem.Channel, 0))

                ' The buddy flag is saved only outside MOH, where its group is visible. The key
                ' suffix is chosen by the same IsBuddy test as in the constructor, so it is read
                ' and written in one place.
                If Globals.IsBuddy Then
                    VelroTo.Common.Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "device" & _DeviceNumber & "master", CStr(IIf(CheckBoxBuddy1.Checked, "1", "0")))
                Else
                    VelroTo.Common.Settings.IniFile.SaveIniSetting(Globals.SettingsInifile, "audio", "device" & _DeviceNumber & "buddy1", CStr(IIf(CheckBoxBuddy1.Checked, "1", "0")))
                End If
            End If

            ' Reached only after every save has succeeded; an exception skips this, and the dialog
            ' stays open after the error is shown.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()

        Catch ex As Exception
            ' The full exception text goes to the log, while the user sees only ex.Message.
            VelroTo.Common.Log.General.WriteError(ex.ToString)
            VelroTo.Common.BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Adds one WaveItem per channel, 0 to Channels - 1, for each input device not filtered out by
    ''' its Details text. A device with Channels 0 adds nothing. If several entries match, the last
    ''' one stays selected.
    ''' </summary>
    Private Sub PopulateAudioCombo(ByVal combo As ComboBox, ByVal devices As Dictionary(Of String, WaveInDeviceInfo), ByVal selectedDevice As String, ByVal selectedChannel As Integer)

        combo.ValueMember = "Value"
        combo.DisplayMember = "Text"

        For Each key As String In devices.Keys
            Dim info As WaveInDeviceInfo = devices(key)

            If info.Details.Contains("WIDWOD") Then Continue For
            If info.Details.StartsWith("Ulink") Then Continue For

            For channel As Integer = 0 To info.Channels - 1
                Dim item As New WaveItem(key, info.Details, channel)
                combo.Items.Add(item)

                If selectedDevice = key AndAlso selectedChannel = channel Then
                    combo.SelectedItem = item
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same listing and preselection as the input overload, for output devices.
    ''' </summary>
    Private Sub PopulateAudioCombo(ByVal combo As ComboBox, ByVal devices As Dictionary(Of String, WaveOutDeviceInfo), ByVal selectedDevice As String, ByVal selectedChannel As Integer)

        combo.ValueMember = "Value"
        combo.DisplayMember = "Text"

        For Each key As String In devices.Keys
            Dim info As WaveOutDeviceInfo = devices(key)

            If info.Details.Contains("WIDWOD") Then Continue For
            If info.Details.StartsWith("Ulink") Then Continue For

            For channel As Integer = 0 To info.Channels - 1
                Dim item As New WaveItem(key, info.Details, channel)
                combo.Items.Add(item)

                If selectedDevice = key AndAlso selectedChannel = channel Then
                    combo.SelectedItem = item
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Holds a device key, its Details text and a zero-based channel. Value returns the item
    ''' itself, so ValueMember yields the whole WaveItem.
    ''' </summary>
    Private Class WaveItem
        Private _Key As String
        Private _Display As String
        Private _Channel As Integer

        Public Sub New(ByVal key As String, ByVal display As String, ByVal channel As Integer)
            _Key = key
            _Display = display
            _Channel = channel
        End Sub

        Public ReadOnly Property Device() As String
            Get
                Return _Key
            End Get
        End Property

        Public ReadOnly Property Channel() As Integer
            Get
                Return _Channel
            End Get
        End Property

        Public ReadOnly Property Value() As WaveItem
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Livewire keys show the channel as a zero-based stream number, and "ASIO:" keys show only
        ''' the details. Others drop an "In - " or "Out - " prefix and count channels from 1, e.g.
        ''' "In - Line" with channel 0 shows "Line (Channel 1)".
        ''' </summary>
        Public ReadOnly Property Text() As String
            Get
                Select Case _Key
                    Case "LIVEWIREOUT", "LIVEWIREFROM", "LIVEWIRETO"
                        Return String.Format("{0} stream {1}", _Display, _Channel)
                    Case Else
                        If _Key.StartsWith("ASIO:") Then
                            Return String.Format("{0}", _Display)
                        Else
                            Dim display As String
                            If _Display.StartsWith("In - ") Then
                                display = _Display.Substring(5)
                            ElseIf _Display.StartsWith("Out - ") Then
                                display = _Display.Substring(6)
                            Else
                                display = _Display
                            End If


                            Return String.Format("{0} (Channel {1})", display, _Channel + 1)
                        End If
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Pairs an input type number with a description; ToString returns the description, so list
    ''' controls display that text.
    ''' </summary>
    Private Class Input
        Public InputType As Integer
        Public Description As String

        Public Sub New(ByVal inputKind As Integer, ByVal description As String)
            Me.InputType = inputKind
            Me.Description = description
        End Sub

        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class
End Class
