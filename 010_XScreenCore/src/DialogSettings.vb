' Builds a settings dialog with one user-control page per settings area, fills those pages from
' the INI file and writes them back when OK is pressed. The constructor runs three steps in order:
' designer setup, page creation, then loading values. The radio buttons on the left pick which
' page is visible in the right pane of the split container. The _Loading flag is shared by these
' steps and blocks page switching while the dialog is being built. OK runs validation and then
' saving, and it closes the dialog only when both succeed. A padding-change event from the layout
' page is re-raised as this dialog's own event.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports VelroTo.Common
Imports VelroTo.Common.Settings.IniFile

Public Class DialogSettings

#Region "Class Members"
  ''' <summary>
  ''' Typed references to the same page instances held in _Controls, so loading and saving can reach
  ''' each page's child controls directly. They are set once in CreateControls.
  ''' </summary>
  Private _Audio As SettingsAudio
  Private _GPIO As SettingsGPIO
  Private _Handset As SettingsHandset
  Private _XScreen As SettingsXScreen
  Private _Loc As SettingsLocation
  Private _Data As SettingsData
  ''' <summary>
  ''' Declared WithEvents so that _Layout_MainButtonRightPaddingChanged can handle the page's
  ''' MainButtonRightPaddingChanged event.
  ''' </summary>
  Private WithEvents _Layout As SettingsLayout
  Private _Buddy As SettingsBuddy
  Private _Editor As SettingsEditor
  Private _Chat As SettingsChat
  Private _Web As SettingsWeb
  Private _Image As SettingsImage
  ''' <summary>
  ''' While True, ToggleSelection ignores every radio-button change. It starts True because
  ''' InitializeComponent runs while _Controls is still empty, and looking up a page at that point
  ''' would throw.
  ''' </summary>
  Private _Loading As Boolean = True
#End Region

#Region "Constructor"
  ''' <summary>
  ''' InitializeComponent must run first because CreateControls adds pages to SplitContainer1 and
  ''' checks a radio button. CreateControls must run before ConfigureAndPopulateControls, which
  ''' reads through the typed page fields.
  ''' </summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    CreateControls()
    ConfigureAndPopulateControls()

  End Sub
#End Region

#Region "Properties"
  ''' <summary>
  ''' ToggleSelection uses this dictionary to choose the page to show, while loading and saving use
  ''' the typed fields. Replacing the dictionary after construction does not change those fields or
  ''' the controls already in the panel.
  ''' </summary>
  Public Property SettingsControls() As Dictionary(Of SettingsPageType, UserControl)
    Get
      Return _Controls
    End Get
    Set (value As Dictionary(Of SettingsPageType, UserControl))
      _Controls = value
    End Set
  End Property

  ''' <summary>
  ''' Created by its field initializer, so it already exists but is empty when InitializeComponent
  ''' runs.
  ''' </summary>
  Private _Controls As New Dictionary(Of SettingsPageType, UserControl)
#End Region

#Region "Private Methods"
  ''' <summary>
  ''' Creates one page per SettingsPageType key, 13 in all, and docks each page into the right-hand
  ''' pane. Dictionary.Add throws on a duplicate key, so each type can appear only once. The Clock
  ''' page has no typed field and is reached only through _Controls.
  ''' </summary>
  Private Sub CreateControls()

    _Controls.Add(SettingsPageType.Audio, New SettingsAudio())
    _Controls.Add(SettingsPageType.Location, New SettingsLocation())
    _Controls.Add(SettingsPageType.Handset, New SettingsHandset())
    _Controls.Add(SettingsPageType.Buddy, New SettingsBuddy())
    _Controls.Add(SettingsPageType.Data, New SettingsData())
    _Controls.Add(SettingsPageType.Editor, New SettingsEditor())
    _Controls.Add(SettingsPageType.Chat, New SettingsChat())
    _Controls.Add(SettingsPageType.GPIO, New SettingsGPIO())
    _Controls.Add(SettingsPageType.Layout, New SettingsLayout())
    _Controls.Add(SettingsPageType.Clock, New SettingsClock())
    _Controls.Add(SettingsPageType.Web, New SettingsWeb())
    _Controls.Add(SettingsPageType.Image, New SettingsImage())
    _Controls.Add(SettingsPageType.XScreen, New SettingsXScreen())

    ' Each DirectCast depends on the key above having been paired with a page of the matching
    ' class; a mismatch throws InvalidCastException here.
    _Audio = DirectCast(_Controls(SettingsPageType.Audio), SettingsAudio)
    _GPIO = DirectCast(_Controls(SettingsPageType.GPIO), SettingsGPIO)
    _Handset = DirectCast(_Controls(SettingsPageType.Handset), SettingsHandset)
    _Loc = DirectCast(_Controls(SettingsPageType.Location), SettingsLocation)
    _Data = DirectCast(_Controls(SettingsPageType.Data), SettingsData)
    _Layout = DirectCast(_Controls(SettingsPageType.Layout), SettingsLayout)
    _Buddy = DirectCast(_Controls(SettingsPageType.Buddy), SettingsBuddy)
    _Editor = DirectCast(_Controls(SettingsPageType.Editor), SettingsEditor)
    _Chat = DirectCast(_Controls(SettingsPageType.Chat), SettingsChat)
    _Web = DirectCast(_Controls(SettingsPageType.Web), SettingsWeb)
    _Image = DirectCast(_Controls(SettingsPageType.Image), SettingsImage)
    _XScreen = DirectCast(_Controls(SettingsPageType.XScreen), SettingsXScreen)

    'add to splitcontainer pane2
    For Each con As KeyValuePair(Of SettingsPageType, UserControl) In _Controls
      ' Every page fills the same pane and starts hidden, so ToggleSelection can show exactly one
      ' page on top.
      con.Value.Dock = DockStyle.Fill
      SplitContainer1.Panel2.Controls.Add(con.Value)
      con.Value.Hide()
    Next

    ' The flag is cleared before Location is checked, so that the resulting CheckedChanged reaches
    ' ToggleSelection and shows the Location page.
    _Loading = False

    'select the list box item
    radioBtnLocation.Checked = True

  End Sub

  ''' <summary>
  ''' Sets visibility for the build flavour and licence, then loads every page from Data.Locations
  ''' and the INI file. The outer Try stops at the first exception and shows one message, so every
  ''' control after the failing line keeps its designer value. Assigning a NumericUpDown a stored
  ''' value outside its Minimum–Maximum range throws, and a non-numeric value in a CByte or Convert
  ''' call also throws; both cases end up in that catch.
  ''' </summary>
  Private Sub ConfigureAndPopulateControls()

    Try

      'set visibility of controls based on build configuration
      radioBtnXScreen.Enabled = Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour

      ' In the XScreen flavour the buddy device prefix and the audio and handset pages are hidden.
      ' In Lite mode the email and purge/timeout fields and the GPIO and Web pages are disabled on
      ' top of that.
      If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
        _Buddy.TextBoxBuddyDevicePrefix.Visible = False
        _Buddy.LabelDevicePrefix.Visible = False
        radioBtnAudio.Visible = False
        radioBtnHandset.Visible = False
        If Licensing.Lite Then
          _Data.TextBoxPrizeInfoEmail.Enabled = False
          _Data.LabelSMTPServer.Enabled = False
          _Data.TextBoxSmtpServer.Enabled = False
          _Data.LabelSMTPServer.Enabled = False
          _Data.TextBoxEmailFrom.Enabled = False
          _Data.LabelEmailFrom.Enabled = False

          ' The Enabled state set here is tested again when loading and when saving ShowTimeout.
          ' Under Lite that INI value is therefore neither shown nor overwritten.
          _Data.NumericUpShowTimeout.Enabled = False
          _Data.NumericUpDownPurgeCalls.Enabled = False

          _Data.LabelShowTimeout.Enabled = False
          _Data.LabelPurgeLimit.Enabled = False
          _Data.LabelTimeoutLimit.Enabled = False
          _Data.labelPurge.Enabled = False

          radioBtnGPIO.Enabled = False
          radioBtnWeb.Enabled = False
        End If
      End If

      ' Location values come from Data.Locations, except CLIWithheldExceptions, which is read
      ' straight from the INI "regional" section; all six are saved to that section.
      _Loading = True
      'load data
      'location prefs
      _Loc.TextBoxInternationalCode.Text = Data.Locations.InternationalCode
      _Loc.TextBoxLongDistanceCode.Text = Data.Locations.LongDistanceCode
      _Loc.NumericUpDownMinimumLookupLength.Value = Data.Locations.MinimumLookupLength
      _Loc.TextBoxAreaCode.Text = Data.Locations.AreaCode
      _Loc.ComboBoxCountryCode.Text = Data.Locations.CountryCode
      _Loc.textWithheldNumberExceptions.Text = VelroTo.Common.Settings.IniFile.GetIniSetting(SettingsInifile, "regional", "CLIWithheldExceptions", "")
      _Loading = False

      'set country code based on locale
      If String.IsNullOrEmpty(Data.Locations.CountryCode) Then
        Dim locale As String = CultureInfo.CurrentCulture.Name
        Select Case locale
          Case "en-US", "en-CA"
            _Loc.ComboBoxCountryCode.Text = "1"
          Case "en-GB"
            _Loc.ComboBoxCountryCode.Text = "44"
          Case "en-AU"
            _Loc.ComboBoxCountryCode.Text = "61"
        End Select
      End If

      'update the number test   
      _Loc.TestNumber()

      'media prefs
      _Audio.NumericUpDownLowPort.Value = GetIniSetting(SettingsInifile, "rtp", "rtpLowPort", 5070)
      ' The defaults 5070 and 5099 are 29 apart, which passes the minimum gap of 2 that
      ' ValidateSettings requires between the high and low ports.
      _Audio.NumericUpDownHighPort.Value = GetIniSetting(SettingsInifile, "rtp", "rtpHighPort", 5099)
      _Audio.ComboBoxPacketSize.SelectedItem = CStr(GetIniSetting(SettingsInifile, "rtp", "defaultPacketSize", 20))

      ' Only a stored 0 shows as uLaw, and every other number shows as aLaw. A stored 3, for
      ' example, appears as aLaw and is saved back as 8.
      Dim sAudioPayload As Integer = GetIniSetting(SettingsInifile, "audio", "payload", 8)
      If sAudioPayload = 0 Then
        _Audio.ComboBoxPayload.SelectedItem = "uLaw"
      Else
        _Audio.ComboBoxPayload.SelectedItem = "aLaw"
      End If

      'default group for solo
      _Data.TextBoxSoloGroup.Text = GetIniSetting(SettingsInifile, "data", "SoloGroup", "Group1")
      _Data.NumericUpDownPurgeCalls.Value = GetIniSetting(SettingsInifile, "data", "purgeCallsDays", 1000)

      ' When Lite has disabled this control, the INI value is left untouched rather than loaded.
      If _Data.NumericUpShowTimeout.Enabled Then 'when licensing lite, we really don't want to alter settings in .ini file
        _Data.NumericUpShowTimeout.Value = GetIniSetting(SettingsInifile, "data", "ShowTimeout", 6)
      End If

      ' Any stored value other than "0", including "yes", ticks the box. Saving always writes "1"
      ' or "0".
      _Data.checkBoxHighlight.Checked = Not GetIniSetting(SettingsInifile, "data", "ShowHighlight", "0") = "0"

      _Data.TextBoxSmtpServer.Text = GetIniSetting(SettingsInifile, "smtp", "server", "")
      _Data.TextBoxPrizeInfoEmail.Text = GetIniSetting(SettingsInifile, "smtp", "prizeWinnerEmail", "")
      _Data.TextBoxEmailFrom.Text = GetIniSetting(SettingsInifile, "smtp", "emailFrom", "")

      'buddy prefs
      Dim soloextension As String = GetIniSetting(SettingsInifile, "buddy", "solo", "")
      ' When the "master" key is absent, the value of the "solo" key is used instead. Saving
      ' writes only "master".
      _Buddy.TextBoxMainSolo.Text = GetIniSetting(SettingsInifile, "buddy", "master", soloextension)
      ' The "?" default keeps the prefix non-empty, and ValidateSettings rejects an empty prefix
      ' even in the XScreen flavour, where the field is hidden.
      _Buddy.TextBoxBuddyDevicePrefix.Text = GetIniSetting(SettingsInifile, "buddy", "deviceprefix", "?")

      'handset prefs
      _Handset.CheckBoxHandsetEnabled.Checked = GetIniSetting(SettingsInifile, "handset", "Enabled", "0") = "1"
      _Handset.CheckBoxHandsetAutoAnswer.Checked = GetIniSetting(SettingsInifile, "handset", "AutoAnswer", "1") = "1"
      _Handset.TextBoxHandsetUsername.Text = GetIniSetting(SettingsInifile, "handset", "username", "handset")
      ' Defaults to this machine's name when no domain is stored.
      _Handset.TextBoxHandsetDomain.Text = GetIniSetting(SettingsInifile, "handset", "domain", My.Computer.Name)
      _Handset.NumericUpDownLocalHandsetPort.Value = GetIniSetting(SettingsInifile, "handset", "localport", 5060)
      _Handset.TextBoxHandsetExternalIp.Text = GetIniSetting(SettingsInifile, "handset", "externalIp", "")

      'set the text to autmatic if its empty
      If String.IsNullOrEmpty(_Handset.TextBoxHandsetExternalIp.Text) Then
        ' An empty address is shown as the SettingsAutoIp resource text. SaveSettings compares
        ' against that text, ignoring case, and turns it back into an empty value.
        _Handset.TextBoxHandsetExternalIp.Text = My.Resources.SettingsAutoIp
      End If

      ' The registration line is filled only when the stored expiry matches "yyyy-MM-dd HH:mm:ss"
      ' exactly in the invariant culture. An empty or differently formatted value leaves the label
      ' as designed. The expired marker is added when the expiry is earlier than the local Now.
      Dim sExpires As String = GetIniSetting(SettingsInifile, "handset", "registeredExpires", "")
      Dim expires As Date
      If Date.TryParseExact(sExpires, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, expires) Then
        _Handset.LabelHandsetLastRegistered.Text = String.Format(My.Resources.SettingsHandsetRegistration, GetIniSetting(SettingsInifile, "handset", "registeredAddress", ""), GetIniSetting(SettingsInifile, "handset", "registeredPort", 5060), expires, IIf(expires < Now, My.Resources.SettingsHandsetExpired, ""))
      End If

      'set editor/browser normally
      _Editor.TextBoxExternalEditor.Text = GetIniSetting(SettingsInifile, "Audio", "ExternalEditor", "")
      ' The arguments are read with the wide-character reader and only when the INI file exists.
      ' Otherwise the box keeps its designer text.
      If File.Exists(SettingsInifile) Then
        _Editor.TextBoxExternalEditorArguments.Text = GetIniSettingW(SettingsInifile, "Audio", "ExternalEditorArguments", """{0}""")
      End If

      'wavemixer - audio in/out prefs
      _Audio.NumericUpDownWaveInBuffer.Value = GetIniSetting(SettingsInifile, "Audio", "WaveInBufferSize", 50)
      ' ValidateSettings requires the wave-in and wave-out buffer sizes to be multiples of 10. The
      ' defaults of 50 and 100 satisfy this.
      _Audio.NumericUpDownWaveInMaxBuffers.Value = GetIniSetting(SettingsInifile, "Audio", "WaveInMaxBuffers", 2)
      _Audio.NumericUpDownWaveInPrefetch.Value = GetIniSetting(SettingsInifile, "Audio", "WaveInPrefetch", 20)
      _Audio.NumericUpDownWaveOutBuffer.Value = GetIniSetting(SettingsInifile, "Audio", "WaveOutMaxBufferSize", 100)
      _Audio.NumericUpDownWaveOutPrequeue.Value = GetIniSetting(SettingsInifile, "Audio", "WaveOutPrequeue", 20)

      'chat prefs
      _Chat.TextBoxChatName.Text = GetIniSetting(SettingsInifile, SettingsKey, "ChatName", My.Computer.Name)
      ' The chat name is stored under the SettingsKey section rather than "Chat". The countdown
      ' stays as free text here and is checked as an integer when OK is pressed.
      _Chat.textChatCountdownInterval.Text = GetIniSetting(SettingsInifile, "Chat", "ChatCountdownAutoInterval", "5")

      'vset
      _XScreen.TextVSetIPAddress.Text = GetIniSetting(SettingsInifile, "VSet", "ipaddress", "")

      'GPIO - advantech 
      Try
        ' Only the first device returned by the dictionary's enumeration is shown. The inner Try
        ' means a device-list failure is logged and reported without stopping the rest of the
        ' load.
        Dim devices As Dictionary(Of Integer, String) = VelroTo.Advantech.Devices.GetDeviceList()
        If devices.Count > 0 Then
          For Each key As Integer In devices.Keys
            _GPIO.LabelAdvantechDevice.Text = devices(key)
            Exit For 'only used the first one
          Next
        End If
      Catch ex As Exception
        Log.General.WriteError(ex.ToString)
        BBMessageBox.Show(String.Format("Failed to load Advantech Devices - {0}", ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      ' Element IP and channels are loaded and saved in every flavour. The Select below only
      ' controls whether the channels can be edited.
      _GPIO.TextBoxElementIp.Text = GetIniSetting(SettingsInifile, "element", "ip", "")
      _GPIO.NumericUpDownElementChannel1.Value = GetIniSetting(SettingsInifile, "element", "channel1", 0)
      _GPIO.NumericUpDownElementChannel2.Value = GetIniSetting(SettingsInifile, "element", "channel2", 0)

      ' The channel boxes can be edited only in the Solo flavour; every other flavour gets them
      ' disabled.
      Select Case Globals.ApplicationFlavour
        Case IApplicationType.FunctionalityFlavour.SoloFlavour
          _GPIO.NumericUpDownElementChannel1.Enabled = True
          _GPIO.NumericUpDownElementChannel2.Enabled = True
        Case Else 'OPP or UNKNOWN
          _GPIO.NumericUpDownElementChannel1.Enabled = False
          _GPIO.NumericUpDownElementChannel2.Enabled = False
      End Select

      ' Only a stored 1 ticks the start or stop box; saving writes "1" or "0".
      _GPIO.CheckBoxElementStart.Checked = GetIniSetting(SettingsInifile, "element", "startButton", 0) = 1
      _GPIO.CheckBoxElementStop.Checked = GetIniSetting(SettingsInifile, "element", "stopButton", 0) = 1

      'Order is important when loading values 2 properties are set when MainButtonRightPadding is set. 
      _Layout.TrackBarAdjustButtonSpacing.Value = CByte(GetIniSetting(SettingsInifile, "layout", "MainButtonRightPadding", "0"))
      ' MaxLines stays plain text here. SaveSettings writes it only if the text parses as an
      ' integer, so "abc" keeps the old stored value.
      _Layout.TextBoxMaxLines.Text = GetIniSetting(SettingsInifile, "layout", "MaxLines", "12")
      ' Convert.ToBoolean accepts only "True" or "False", ignoring case. Any other stored text
      ' throws and ends loading in the outer catch. Saving writes Boolean.ToString, so the round
      ' trip matches.
      _Layout.chkUnavailable.Checked = Convert.ToBoolean(GetIniSetting(SettingsInifile, "layout", "ShowAllLines", "True"))
      _Layout.TextBoxDeviceHeight.Text = GetIniSetting(SettingsInifile, "layout", "DeviceHeight", "60")
      _Layout.TextBoxDeviceWidth.Text = GetIniSetting(SettingsInifile, "layout", "DeviceWidth", "490")
      _Layout.TextBoxLineHeight.Text = GetIniSetting(SettingsInifile, "layout", "LineHeight", "60")
      _Layout.TextBoxLineWidth.Text = GetIniSetting(SettingsInifile, "layout", "LineWidth", "490")
      ' Compared after lower-casing, so "TRUE" counts as true and any other text counts as false.
      ' Saving writes lowercase.
      _Layout.chkIsFullScreenMode.Checked = GetIniSetting(SettingsInifile, "layout", "fullscreen", "true").ToLower = "true"

      'web
      _Web.TextBoxDefaultUrl.Text = GetIniSetting(SettingsInifile, "webviewer", "defaulturl", String.Empty)
      ' A stored interval outside the control's range is replaced by Minimum rather than clamped.
      ' A value above Maximum therefore also becomes Minimum.
      Dim webrefeshinterval As Decimal = GetIniSetting(SettingsInifile, "webviewer", "refreshinterval", 30)
      If webrefeshinterval > _Web.NumericUpDownRefreshInterval.Maximum OrElse webrefeshinterval < _Web.NumericUpDownRefreshInterval.Minimum Then
        _Web.NumericUpDownRefreshInterval.Value = _Web.NumericUpDownRefreshInterval.Minimum
      Else
        _Web.NumericUpDownRefreshInterval.Value = webrefeshinterval
      End If
      ' CBool accepts "True" or "False" and numeric strings such as "0" and "1". The values are
      ' saved back via CStr as "True" or "False".
      _Web.CheckBoxShowAddressBar.Checked = CBool(GetIniSetting(SettingsInifile, "webviewer", "showaddressbar", "False"))
      _Web.CheckBoxEnableRefreshInterval.Checked = CBool(GetIniSetting(SettingsInifile, "webviewer", "enablerefresh", "False"))

      'image
      _Image.TextBoxImageLocation.Text = GetIniSetting(SettingsInifile, "imageviewer", "imagefile", "")
      ' Display types 1, 2 and 3 select Normal, Stretch and Center. Any other byte value leaves
      ' the radio buttons as designed, and a value above 255 throws in CByte.
      Select Case CByte(GetIniSetting(SettingsInifile, "imageviewer", "displaytype", "1"))
        Case 1
          _Image.RadioButtonNormal.Checked = True
        Case 2
          _Image.RadioButtonStretchImage.Checked = True
        Case 3
          _Image.RadioCenterImage.Checked = True
      End Select

    Catch ex As Exception
      ' Reached by the first failure in loading; every setting loaded before it keeps its new
      ' value.
      Log.General.WriteError(ex.ToString)
      BBMessageBox.Show(String.Format("Some settings failed to load - {0}", ex.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' ToggleSelection does not look at the button's Checked state. Both the button being cleared and
  ''' the one being set call it, and each of them re-shows a page.
  ''' </summary>
  Private Sub radioBtnLocation_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnLocation.CheckedChanged
    ToggleSelection(radioBtnLocation, SettingsPageType.Location)
  End Sub
  Private Sub radioBtnAudio_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnAudio.CheckedChanged
    ToggleSelection(radioBtnAudio, SettingsPageType.Audio)
  End Sub
  Private Sub radioBtnHandset_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnHandset.CheckedChanged
    ToggleSelection(radioBtnHandset, SettingsPageType.Handset)
  End Sub
  Private Sub radioBtnBuddy_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnBuddy.CheckedChanged
    ToggleSelection(radioBtnBuddy, SettingsPageType.Buddy)
  End Sub
  Private Sub radioBtnData_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnData.CheckedChanged
    ToggleSelection(radioBtnData, SettingsPageType.Data)
  End Sub
  Private Sub radioBtnEditor_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnEditor.CheckedChanged
    ToggleSelection(radioBtnEditor, SettingsPageType.Editor)
  End Sub
  Private Sub radioBtnChat_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnChat.CheckedChanged
    ToggleSelection(radioBtnChat, SettingsPageType.Chat)
  End Sub
  Private Sub radioBtnGPIO_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnGPIO.CheckedChanged
    ToggleSelection(radioBtnGPIO, SettingsPageType.GPIO)
  End Sub
  Private Sub radioBtnLayout_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnLayout.CheckedChanged
    ToggleSelection(radioBtnLayout, SettingsPageType.Layout)
  End Sub
  Private Sub radioBtnClock_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnClock.CheckedChanged
    ToggleSelection(radioBtnClock, SettingsPageType.Clock)
  End Sub
  Private Sub radioBtnWeb_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnWeb.CheckedChanged
    ToggleSelection(radioBtnWeb, SettingsPageType.Web)
  End Sub
  Private Sub radioBtnImage_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnImage.CheckedChanged
    ToggleSelection(radioBtnImage, SettingsPageType.Image)
  End Sub
  Private Sub radioBtnXScreen_CheckedChanged(sender As Object, e As EventArgs) Handles radioBtnXScreen.CheckedChanged
    ToggleSelection(radioBtnXScreen, SettingsPageType.XScreen)
  End Sub
  ''' <summary>
  ''' Validation runs first, so invalid input writes nothing. If saving fails part way, keys written
  ''' before the failure stay in the INI file and the dialog stays open.
  ''' </summary>
  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

    If ValidateSettings() AndAlso SaveSettings() Then
      Me.DialogResult = DialogResult.OK
      Me.Close()
    End If

  End Sub

  ''' <summary>
  ''' Closes without writing anything to the INI file.
  ''' </summary>
  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  ''' Hides every child of Panel2 and then shows the page mapped to pageType. The DirectCast assumes
  ''' every child of Panel2 is a UserControl, and any other control placed there would throw
  ''' InvalidCastException.
  ''' </summary>
  Private Sub ToggleSelection(radioBtn As RadioButton, pageType As SettingsPageType)
    If _Loading Then
      Exit Sub
    End If

    'hide all child controls
    For Each ctrl As Object In SplitContainer1.Panel2.Controls
      DirectCast(ctrl, UserControl).Hide()
    Next

    'show selected control
    _Controls(pageType).Show()

  End Sub

  ''' <summary>
  ''' Checks run in a fixed order and stop at the first failure, which shows a message. The port,
  ''' group, buffer and prefix checks also check a radio button to bring the offending page forward.
  ''' The countdown and IP checks only show the message.
  ''' </summary>
  Private Function ValidateSettings() As Boolean

    'audio
    'validate the minimum high/low port range
    If (_Audio.NumericUpDownHighPort.Value - _Audio.NumericUpDownLowPort.Value) < 2 Then
      ' With low 5070 and high 5071 the difference is 1, so validation fails; with a high of 5072
      ' it passes.
      BBMessageBox.Show(My.Resources.SettingsPortRangeInvalid, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      radioBtnAudio.Checked = True
      Return False
    End If

    'data
    If String.IsNullOrEmpty(_Data.TextBoxSoloGroup.Text) Then
      BBMessageBox.Show(My.Resources.SettingsDataGroupRequired, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      radioBtnData.Checked = True
      Return False
    End If

    'wavemixer
    Dim remainder As Integer
    ' Only the remainder from DivRem is used. A size of 55 leaves 5 and is rejected, while 50
    ' leaves 0 and passes.
    Math.DivRem(Convert.ToInt32(_Audio.NumericUpDownWaveInBuffer.Value), 10, remainder)
    If remainder <> 0 Then
      BBMessageBox.Show(My.Resources.SettingsWaveInBuffer10, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      radioBtnAudio.Checked = True
      Return False
    End If
    Math.DivRem(Convert.ToInt32(_Audio.NumericUpDownWaveOutBuffer.Value), 10, remainder)
    If remainder <> 0 Then
      BBMessageBox.Show(My.Resources.SettingsWaveOutBuffer10, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      radioBtnAudio.Checked = True
      Return False
    End If

    'buddy
    If String.IsNullOrEmpty(_Buddy.TextBoxBuddyDevicePrefix.Text) Then
      ' Required in every flavour, including XScreen, where the field is hidden and only its
      ' loaded value, defaulting to "?", can satisfy this check.
      BBMessageBox.Show(My.Resources.SettingsBuddyPrefixRequired, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      radioBtnBuddy.Checked = True
      Return False
    End If

    'chat
    Try
      ' Convert.ToInt32 throws on empty or non-numeric text, so an empty countdown is rejected as
      ' well.
      Convert.ToInt32(_Chat.textChatCountdownInterval.Text)
    Catch ex As Exception
      BBMessageBox.Show("Countdown Interval is not a valid number", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    End Try

    'xscreen
    Try
      ' An empty address is allowed. A non-empty one must parse as an IPv4 or IPv6 address.
      If Not String.IsNullOrEmpty(_XScreen.TextBoxCallProviderIP.Text) Then
        IPAddress.Parse(_XScreen.TextBoxCallProviderIP.Text)
      End If
    Catch ex As Exception
      BBMessageBox.Show("Call Provider IP address is not a valid IP Address", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    End Try

    'vset
    Try
      ' Uses the same rule as the call provider address; an empty VSet address is valid and later
      ' saves vsetenabled as false.
      If Not String.IsNullOrEmpty(_XScreen.TextVSetIPAddress.Text) Then
        IPAddress.Parse(_XScreen.TextVSetIPAddress.Text)
      End If
    Catch ex As Exception
      BBMessageBox.Show("VSet IP address is not a valid IP Address", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    End Try

    Return True

  End Function

  ''' <summary>
  ''' Writes each page's values key by key in a fixed order. Any exception is logged and makes it
  ''' return False, leaving the keys already written in place and the dialog open.
  ''' </summary>
  Private Function SaveSettings() As Boolean

    Try

      'basic
      SaveIniSetting(SettingsInifile, "Chat", "ChatCountdownAutoInterval", _Chat.textChatCountdownInterval.Text)

      'location prefs
      SaveIniSetting(SettingsInifile, "regional", "InternationalCode", _Loc.TextBoxInternationalCode.Text)
      ' Location values are written to the INI "regional" section even though most of them were
      ' loaded from Data.Locations.
      SaveIniSetting(SettingsInifile, "regional", "CountryCode", _Loc.ComboBoxCountryCode.Text)
      SaveIniSetting(SettingsInifile, "regional", "AreaCode", _Loc.TextBoxAreaCode.Text)
      SaveIniSetting(SettingsInifile, "regional", "LongDistanceCode", _Loc.TextBoxLongDistanceCode.Text)
      SaveIniSetting(SettingsInifile, "regional", "MinimumLookupLength", CStr(_Loc.NumericUpDownMinimumLookupLength.Value))
      SaveIniSetting(SettingsInifile, "regional", "CLIWithheldExceptions", _Loc.textWithheldNumberExceptions.Text)

      'audio prefs
      SaveIniSetting(SettingsInifile, "rtp", "rtpLowPort", CStr(_Audio.NumericUpDownLowPort.Value))
      SaveIniSetting(SettingsInifile, "rtp", "rtpHighPort", CStr(_Audio.NumericUpDownHighPort.Value))
      SaveIniSetting(SettingsInifile, "rtp", "defaultPacketSize", CStr(_Audio.ComboBoxPacketSize.SelectedItem))

      ' aLaw is written as 8 and uLaw as 0. When neither is selected, the payload key is left
      ' unchanged.
      Dim payload As String
      payload = CStr(_Audio.ComboBoxPayload.SelectedItem)
      If (payload = "aLaw") Then
        SaveIniSetting(SettingsInifile, "audio", "payload", "8")
      ElseIf (payload = "uLaw") Then
        SaveIniSetting(SettingsInifile, "audio", "payload", "0")
      End If

      'data prefs
      SaveIniSetting(SettingsInifile, "data", "SoloGroup", _Data.TextBoxSoloGroup.Text)
      SaveIniSetting(SettingsInifile, "data", "purgeCallsDays", CStr(_Data.NumericUpDownPurgeCalls.Value))
      ' Under Lite the control is disabled, so the stored ShowTimeout is kept as it was.
      If _Data.NumericUpShowTimeout.Enabled Then SaveIniSetting(SettingsInifile, "data", "ShowTimeout", CStr(_Data.NumericUpShowTimeout.Value))
      SaveIniSetting(SettingsInifile, "data", "ShowHighlight", CStr(IIf(_Data.checkBoxHighlight.Checked, "1", "0")))

      SaveIniSetting(SettingsInifile, "smtp", "server", _Data.TextBoxSmtpServer.Text)
      SaveIniSetting(SettingsInifile, "smtp", "prizeWinnerEmail", _Data.TextBoxPrizeInfoEmail.Text)
      SaveIniSetting(SettingsInifile, "smtp", "emailFrom", _Data.TextBoxEmailFrom.Text)

      'buddy prefs
      SaveIniSetting(SettingsInifile, "buddy", "master", _Buddy.TextBoxMainSolo.Text)
      ' Only "master" is written; a stored "solo" key is left as it was.
      SaveIniSetting(SettingsInifile, "buddy", "deviceprefix", _Buddy.TextBoxBuddyDevicePrefix.Text)

      'handset prefs
      SaveIniSetting(SettingsInifile, "handset", "Enabled", CStr(IIf(_Handset.CheckBoxHandsetEnabled.Checked, "1", "0")))
      SaveIniSetting(SettingsInifile, "handset", "AutoAnswer", CStr(IIf(_Handset.CheckBoxHandsetAutoAnswer.Checked, "1", "0")))
      SaveIniSetting(SettingsInifile, "handset", "UserName", _Handset.TextBoxHandsetUsername.Text)
      SaveIniSetting(SettingsInifile, "handset", "Domain", _Handset.TextBoxHandsetDomain.Text)
      SaveIniSetting(SettingsInifile, "handset", "LocalPort", CStr(_Handset.NumericUpDownLocalHandsetPort.Value))

      ' The automatic placeholder text is stored as an empty value, which the loader shows as the
      ' placeholder again.
      If String.Equals(_Handset.TextBoxHandsetExternalIp.Text, My.Resources.SettingsAutoIp, StringComparison.OrdinalIgnoreCase) Then
        SaveIniSetting(SettingsInifile, "handset", "externalIp", "")
      Else
        SaveIniSetting(SettingsInifile, "handset", "externalIp", _Handset.TextBoxHandsetExternalIp.Text)
      End If

      'editor/browser prefs
      SaveIniSetting(SettingsInifile, "Audio", "ExternalEditor", _Editor.TextBoxExternalEditor.Text)
      SaveIniSetting(SettingsInifile, "Audio", "ExternalEditorArguments", _Editor.TextBoxExternalEditorArguments.Text)

      'wavemixer options
      SaveIniSetting(SettingsInifile, "Audio", "WaveInBufferSize", CStr(_Audio.NumericUpDownWaveInBuffer.Value))
      SaveIniSetting(SettingsInifile, "Audio", "WaveInMaxBuffers", CStr(_Audio.NumericUpDownWaveInMaxBuffers.Value))
      SaveIniSetting(SettingsInifile, "Audio", "WaveInPrefetch", CStr(_Audio.NumericUpDownWaveInPrefetch.Value))

      SaveIniSetting(SettingsInifile, "Audio", "WaveOutMaxBufferSize", CStr(_Audio.NumericUpDownWaveOutBuffer.Value))
      ' Both buffer sizes written here have already passed the multiple-of-10 check in
      ' ValidateSettings.
      SaveIniSetting(SettingsInifile, "Audio", "WaveOutPrequeue", CStr(_Audio.NumericUpDownWaveOutPrequeue.Value))

      'chat prefs
      SaveIniSetting(SettingsInifile, SettingsKey, "ChatName", CStr(IIf(String.IsNullOrEmpty(_Chat.TextBoxChatName.Text), My.Computer.Name, _Chat.TextBoxChatName.Text)))

      'gpio prefs
      SaveIniSetting(SettingsInifile, "element", "ip", _GPIO.TextBoxElementIp.Text)
      SaveIniSetting(SettingsInifile, "element", "channel1", CStr(_GPIO.NumericUpDownElementChannel1.Value))
      SaveIniSetting(SettingsInifile, "element", "channel2", CStr(_GPIO.NumericUpDownElementChannel2.Value))
      SaveIniSetting(SettingsInifile, "element", "startButton", CStr(IIf(_GPIO.CheckBoxElementStart.Checked, "1", "0")))
      SaveIniSetting(SettingsInifile, "element", "stopButton", CStr(IIf(_GPIO.CheckBoxElementStop.Checked, "1", "0")))

      'layout
      SaveIniSetting(SettingsInifile, "layout", "MainButtonRightPadding", CStr(_Layout.TrackBarAdjustButtonSpacing.Value))
      ' Booleans are saved with ToString ("True" or "False"), which Convert.ToBoolean reads back
      ' when loading.
      SaveIniSetting(SettingsInifile, "layout", "ShowAllLines", _Layout.chkUnavailable.Checked.ToString)
      SaveIniSetting(SettingsInifile, "layout", "DeviceHeight", _Layout.TextBoxDeviceHeight.Text)
      SaveIniSetting(SettingsInifile, "layout", "DeviceWidth", _Layout.TextBoxDeviceWidth.Text)
      SaveIniSetting(SettingsInifile, "layout", "LineHeight", _Layout.TextBoxLineHeight.Text)
      SaveIniSetting(SettingsInifile, "layout", "LineWidth", _Layout.TextBoxLineWidth.Text)
      SaveIniSetting(SettingsInifile, "layout", "fullscreen", _Layout.chkIsFullScreenMode.Checked.ToString.ToLower())

      'vset
      SaveIniSetting(SettingsInifile, "Vset", "ipaddress", _XScreen.TextVSetIPAddress.Text)
      ' vsetenabled is derived rather than edited: "true" when a VSet address is entered and
      ' "false" when the box is empty.
      SaveIniSetting(SettingsInifile, "xscreen", "vsetenabled", (Not String.IsNullOrEmpty(_XScreen.TextVSetIPAddress.Text)).ToString.ToLower)

      'save the screen
      Dim maxlines As Integer = 0
      ' Written only when the text parses as an integer, so text such as "12a" leaves the stored
      ' MaxLines unchanged.
      If Integer.TryParse(_Layout.TextBoxMaxLines.Text, maxlines) Then
        SaveIniSetting(SettingsInifile, "layout", "MaxLines", CSng(maxlines))
      End If

      'xscreen settings
      If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then 'write the master settings for the admin app
        ' Only in the XScreen flavour: a non-buddy instance writes the provider, address and
        ' password. Studio and show defaults and the dial settings are also written, but only once
        ' the XScreen page reports IsInitialised.
        If Not Globals.IsBuddy Then
          SaveIniSetting(SettingsInifile, "xscreen", "callprovider", _XScreen.ComboBoxCallProvider.Text.ToLower)
          SaveIniSetting(SettingsInifile, "xscreen", "address", _XScreen.TextBoxCallProviderIP.Text)
          SaveIniSetting(SettingsInifile, "xscreen", "password", _XScreen.textPassword.Text)
          If _XScreen.IsInitialised Then
            SaveIniSetting(SettingsInifile, "xscreen", "defaultstudio", _XScreen.comboBoxDefaultStudio.Text)
            SaveIniSetting(SettingsInifile, "xscreen", "defaultshow", _XScreen.comboBoxDefaultShow.Text)
            SaveIniSetting(SettingsInifile, "xscreen", "promptstudio", _XScreen.checkBoxPromptStudio.Checked.ToString)
            SaveIniSetting(SettingsInifile, "xscreen", "promptshow", _XScreen.checkBoxPromptShow.Checked.ToString)
            SaveIniSetting(SettingsInifile, "xscreen", "outbounddialprefix", _XScreen.TextBoxOutboundDialPrefix.Text.Trim)
            SaveIniSetting(SettingsInifile, "xscreen", "dialprefixcharlength", _XScreen.NumericUpDownDialPrefixCharLength.Value.ToString)
            SaveIniSetting(SettingsInifile, "xscreen", "postlinebuttonpause", _XScreen.NumericUpDownDialDelay.Value.ToString)
          End If
        End If
        ' Device mode, director and softphone settings are written by both buddy and non-buddy
        ' instances, provided the XScreen page is initialised.
        If _XScreen.IsInitialised Then
          SaveIniSetting(SettingsInifile, "xscreen", "defaultmode", _XScreen.comboBoxDeviceMode.Text)
          SaveIniSetting(SettingsInifile, "xscreen", "promptmode", _XScreen.checkBoxPromptDeviceMode.Checked.ToString.ToLower)
          SaveIniSetting(SettingsInifile, "xscreen", "defaultdirector", _XScreen.comboBoxDefaultDirector.Text)
          SaveIniSetting(SettingsInifile, "xscreen", "promptdirector", _XScreen.checkBoxPromptDirector.Checked.ToString.ToLower)
          SaveIniSetting(SettingsInifile, "xscreen", "softphoneenabled", _XScreen.CheckBoxVoipEnabled.Checked.ToString.ToLower)
          SaveIniSetting(SettingsInifile, "xscreen", "softphonein", _XScreen.ComboBoxVOIPIn.Text)
          SaveIniSetting(SettingsInifile, "xscreen", "softphoneout", _XScreen.ComboBoxVOIPOut.Text)
        End If
      End If

      'web
      SaveIniSetting(SettingsInifile, "webviewer", "defaulturl", _Web.TextBoxDefaultUrl.Text)
      ' The refresh interval is always within the control's range here, because the loader maps
      ' out-of-range values to Minimum.
      SaveIniSetting(SettingsInifile, "webviewer", "refreshinterval", CStr(_Web.NumericUpDownRefreshInterval.Value))
      SaveIniSetting(SettingsInifile, "webviewer", "enablerefresh", CStr(_Web.CheckBoxEnableRefreshInterval.Checked))
      SaveIniSetting(SettingsInifile, "webviewer", "showaddressbar", CStr(_Web.CheckBoxShowAddressBar.Checked))

      'image
      SaveIniSetting(SettingsInifile, "imageviewer", "imagefile", _Image.TextBoxImageLocation.Text)
      ' Writes 1, 2 or 3 for the checked display mode, matching the loader. When none is checked,
      ' the key is left unchanged.
      If _Image.RadioButtonNormal.Checked Then
        SaveIniSetting(SettingsInifile, "imageviewer", "displaytype", "1")
      ElseIf _Image.RadioButtonStretchImage.Checked Then
        SaveIniSetting(SettingsInifile, "imageviewer", "displaytype", "2")

      ElseIf _Image.RadioCenterImage.Checked Then
        SaveIniSetting(SettingsInifile, "imageviewer", "displaytype", "3")
      End If

      Return True

    Catch ex As Exception
      ' Only the exception message is logged, and no message box is shown. The caller just sees
      ' False and the dialog stays open.
      Log.General.WriteError("An error occurred saving the configuration settings: {0}", ex.Message)
      Return False
    End Try

  End Function

#End Region

  ''' <summary>
  ''' Re-raises the layout page's padding change with this dialog as the sender.
  ''' </summary>
  Private Sub _Layout_MainButtonRightPaddingChanged(sender As Object, e As EventArgs) Handles _Layout.MainButtonRightPaddingChanged
    RaiseEvent MainButtonRightPaddingChanged(Me, e)
  End Sub

  ''' <summary>
  ''' Raised each time the layout page reports a change to MainButtonRightPadding.
  ''' </summary>
  Public Event MainButtonRightPaddingChanged As EventHandler

End Class
