' Shows one phone call record in a docked window and lets the user edit it, writing each change
' back to the record and announcing it with SignalPropertyChanged. A call is loaded by EditCall,
' by SetCall or by a drag-drop, and RefreshCallDetails then copies the record into the controls
' while _Updating is set, so the change handlers do not write those values straight back. Changes
' made by other clients arrive through the record's PropertyChanged event or the provider's
' CallLogEntry event; both skip events that carry this client's own ClientGuid, then refresh the
' form on the UI thread. Category, rating, alert level, gender and age are chosen in reusable
' popup forms, and the screened check box is shown or hidden according to the mode given to
' SetScreenHoldLabel. The form can also mail prize details over SMTP and open a caller history
' dialog.
Imports VelroTo.Common
Imports WeifenLuo.WinFormsUI.Docking

Public Class FormCallDetails : Inherits DockContent
    Implements IDragTarget

    ''' <summary>
    ''' Raised both by the dial button and when the caller history dialog raises its own Dial event.
    ''' </summary>
    Public Event Dial As EventHandler
    Public Event CopyToDirectory As EventHandler
    ''' <summary>
    ''' Delegate used to marshal SetScreenedVisibleControls onto the UI thread with Invoke.
    ''' </summary>
    Public Delegate Sub ScreededVisible(ByVal visible As Boolean)
    ''' <summary>
    ''' MinValue is what Nothing means for a DateTime, so SetCall treats this starting value as "no
    ''' refresh yet". RefreshCallDetails stamps the time after every refresh.
    ''' </summary>
    Private _LastFocusSwitchTime As DateTime = DateTime.MinValue

    Private WithEvents _CallProvider As CallProvider
    Private WithEvents _Phonecall As PhonecallRecord
    Private _PhonecallSesssion As PhonecallSession
    ''' <summary>
    ''' True while RefreshCallDetails writes into the controls. The TextChanged and CheckedChanged
    ''' handlers check it so that filling the form is not taken for a user edit.
    ''' </summary>
    Private _Updating As Boolean
    ''' <summary>
    ''' Set only by SetScreenHoldLabel. In Producer mode SetCheckedScreenControlState hides the
    ''' screened controls by its own rules instead of just loading an image.
    ''' </summary>
    Private _handsetMode As CallProvider.HandsetOperationMode = CallProvider.HandsetOperationMode.NotSet
    Private _screenButtonVisible As Boolean = True
    ''' <summary>
    ''' The SMTP settings are read once, when the form is created. If any of these three is blank,
    ''' the constructor disables the prize email button.
    ''' </summary>
    Private _SmtpServer As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "smtp", "server", "")
    Private _EmailFrom As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "smtp", "emailFrom", "")
    Private _PrizeWinnerEmail As String = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "smtp", "prizeWinnerEmail", "")
    ''' <summary>
    ''' An optional mail body template. When this file is missing, ButtonSendPrizeInfo_Click uses
    ''' the template from the resources.
    ''' </summary>
    Private _WinnerTemplate As String = IO.Path.Combine(VelroTo.Common.Log.CommonApplicationData, "winnertemplate.txt")
    ''' <summary>
    ''' Each selector popup is created once and reused for every call. Its SelectionMade event
    ''' writes the choice into the current record.
    ''' </summary>
    Private WithEvents _FormCallCategory As New FormCallCategory
    Private WithEvents _FormCallRating As New FormCallRating
    Private WithEvents _FormCallAlertLevel As New FormCallAlertLevel
    Private WithEvents _FormCallGender As New FormCallGender
    Private WithEvents _FormAgeCategory As New FormAgeCategory
    Private WithEvents _DialogCallerHistory As New DialogCallerHistory
    ''' <summary>
    ''' Holds the control that was active just before the screened check box was pressed. It is
    ''' given focus back once, then cleared.
    ''' </summary>
    Private focusControl As Control = Nothing
    Private buttonToolTip As New ToolTip
    ''' <summary>
    ''' These fonts are shared: the rating and age buttons switch between the normal font and the
    ''' bold ones depending on whether a value is set.
    ''' </summary>
    Private _ButtonNormalFont As New System.Drawing.Font("Arial", 9.75!)
    Private _RatingBoldFont As New System.Drawing.Font("Arial", 16.0!, System.Drawing.FontStyle.Bold)
    Private _AgeBoldFont As New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        StopEditingCall()

        Call DragTargetHandler.Handle(Me)

        ' Sending prize mail needs a server, a sender and a recipient, so the button is disabled
        ' unless all three settings are non-blank.
        ButtonSendPrizeInfo.Enabled = Not String.IsNullOrEmpty(_SmtpServer) AndAlso Not String.IsNullOrEmpty(_PrizeWinnerEmail) AndAlso Not String.IsNullOrEmpty(_EmailFrom)

        Try
            ' A non-zero ShowHighlight setting turns the category, point and rating labels blue.
            ' If the timeout is above zero, they also get a tooltip built from it. Any failure
            ' here is only logged, and construction goes on.
            If VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "data", "ShowHighlight", "0") <> "0" Then
                labelCategory.ForeColor = Drawing.Color.Blue
                labelPoint.ForeColor = Drawing.Color.Blue
                labelRating.ForeColor = Drawing.Color.Blue

                Dim timeout As Integer = 6
                ' Lite licences always keep the timeout of 6; only full licences read it from the
                ' settings file.
                If Not Licensing.Lite Then timeout = VelroTo.Common.Settings.IniFile.GetIniSetting(Globals.SettingsInifile, "data", "ShowTimeout", 6)

                If timeout > 0 Then
                    ToolTipCallInfo.SetToolTip(labelCategory, String.Format(My.Resources.ShowSpecificFieldWarning, timeout))
                    ToolTipCallInfo.SetToolTip(labelPoint, String.Format(My.Resources.ShowSpecificFieldWarning, timeout))
                    ToolTipCallInfo.SetToolTip(labelRating, String.Format(My.Resources.ShowSpecificFieldWarning, timeout))
                End If
            End If
        Catch ex As Exception
            Log.General.WriteError("Error setting show timeout highlight - " & ex.ToString)
        End Try

        'Tried adding .Focus() when RightToLeft is enabled, but this causes a crash. This is possibly a bug in the dialogs themselves 
        Dim FocusBug As IntPtr
        ' Reading Handle makes each popup create its native window now, before it is first shown.
        ' The value itself is thrown away.
        FocusBug = _FormCallCategory.Handle
        FocusBug = _FormCallRating.Handle
        FocusBug = _FormCallAlertLevel.Handle
        FocusBug = _FormCallGender.Handle
        FocusBug = _FormAgeCategory.Handle
    End Sub

    ''' <summary>
    ''' Drops the current call and session. Because both fields are WithEvents, this also unhooks
    ''' the record's PropertyChanged handler. The controls are not cleared here; the caller must
    ''' call RefreshCallDetails for that, as the panel double-click does.
    ''' </summary>
    Private Sub StopEditingCall()
        _PhonecallSesssion = Nothing
        _Phonecall = Nothing
        EnableControls(False)
    End Sub

    Private Sub EnableControls(ByVal state As Boolean)
        For Each c As Control In TableLayoutPanel1.Controls
            If TypeOf c Is TextBox Then
            ElseIf TypeOf c Is Button Then
            ElseIf TypeOf c Is CheckBox Then
            End If
        Next
    End Sub
    ''' <summary>
    ''' Assigning this property hooks CallLogEntry on the new provider through WithEvents.
    ''' SetCheckedScreenControlState uses the provider in Producer mode, so it has to be set before
    ''' a call with a session is shown in that mode.
    ''' </summary>
    Public Property CallProvider() As CallProvider
        Get
            Return _CallProvider
        End Get
        Set(ByVal value As CallProvider)
            _CallProvider = value
        End Set
    End Property

    Public Sub EditCall(ByVal pc As PhonecallRecord, ByVal pcs As PhonecallSession, ByVal focus As Boolean)
        ' Invoke runs SetCall on the UI thread and waits for it to finish. Because fromActiveCall
        ' is False, the skip check in SetCall never applies to calls made here.
        Invoke(New SetCallDelegate(AddressOf SetCall), pc, pcs, focus, False, False)
    End Sub

    ''' <summary>
    ''' Can be raised off the UI thread. Only a modification made by another client to the call now
    ''' shown causes a refresh; added entries and removed entries are ignored.
    ''' </summary>
    Public Sub _CallProvider_CallLogEntry(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _CallProvider.CallLogEntry
        Select Case e.EntryChange
            Case CallLogEventArgs.Change.added
            Case CallLogEventArgs.Change.modified
                If e.SendingGuid <> Globals.ClientGuid Then
                    If _Phonecall IsNot Nothing Then
                        If _Phonecall.DbCallGuid = e.DbCallGuid Then
                            Me.Invoke(New MethodInvoker(AddressOf RefreshCallDetails))
                        End If
                    End If
                End If
            Case CallLogEventArgs.Change.removed
                If e.SendingGuid <> Globals.ClientGuid Then
                End If

        End Select
    End Sub

    Public Delegate Sub SetCallDelegate(ByVal pc As PhonecallRecord, ByVal p1 As PhonecallSession, ByVal focus As Boolean, ByVal fromActiveCall As Boolean, ByVal forceRefresh As Boolean)
    ''' <summary>
    ''' Loads a call into the form. When this client is not a buddy and no refresh is forced, a
    ''' repeat of the call already shown that comes from the active-call path is ignored if that
    ''' call started before the last refresh. For example, after a refresh at 10:00:05, the same
    ''' record with a start time of 10:00:00 is skipped and logged. Exceptions are logged as
    ''' warnings and not rethrown.
    ''' </summary>
    Public Sub SetCall(ByVal pc As PhonecallRecord, ByVal pcs As PhonecallSession, ByVal focus As Boolean, ByVal fromActiveCall As Boolean, ByVal forceRefresh As Boolean)
        Try
            If Not Globals.IsBuddy AndAlso Not forceRefresh Then
                If fromActiveCall Then
                    If _Phonecall Is pc Then
                        ' Not and And are evaluated without short-circuit. The skip happens only
                        ' when a refresh has already stamped the time and the call started before
                        ' that stamp.
                        If Not _LastFocusSwitchTime = Nothing And pc.StartTime < _LastFocusSwitchTime Then
                            Log.General.WriteLine("Not switching call details - Start={0}, Last={1}, Active={2}", pc.StartTime, _LastFocusSwitchTime, fromActiveCall)
                            Return
                        End If
                    End If
                End If
            End If

            ' This is a reference comparison. A different record replaces both the call and the
            ' session, and WithEvents moves the PropertyChanged handler to the new record. If the
            ' same record comes with another session, the old session is kept.
            If Not _Phonecall Is pc Then
                _Phonecall = pc
                _PhonecallSesssion = pcs
                EnableControls(True)
            End If

            If pcs IsNot Nothing Then
                ' The window and tab caption shows the line number for a live session. For a call
                ' taken from the log, it shows the call's start time instead.
                Me.Text = String.Format("Call Details - Line {0}", pcs.LineNumber)
                TabText = Me.Text
            Else
                Me.Text = String.Format("Call Details - Call Log {0}", pc.StartTime.ToString("HH:mm:ss"))
                TabText = Me.Text
            End If

            ' Defeats .Net bug in 1.1 which causes the focus to not actually be given
            ' when floating.
            Me.ControlBox = False
            Me.ControlBox = True

            ' The refresh runs even when the call has not changed, so an active-call update still
            ' brings the fields up to date.
            RefreshCallDetails()

            ' When asked to take focus, the form puts the cursor in the point text box and
            ' activates its dock pane.
            If focus Then
                TextBoxPoint.Focus()
                Me.DockHandler.Activate()
            End If
        Catch ex As Exception
            Log.General.WriteWarning("Failed to EditCall - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current record into the controls, or blanks them when there is no call. Each
    ''' field is written only when its text differs, so unchanged boxes keep their caret and raise
    ''' no TextChanged event.
    ''' </summary>
    Private Sub RefreshCallDetails()
        _Updating = True
        Try
            ' Visibility goes back to the value set in SetScreenHoldLabel on every refresh.
            ' SetCheckedScreenControlState, called just after, can then hide the controls again in
            ' Producer mode.
            CheckBoxScreened.Visible = _screenButtonVisible
            LabelScreened.Visible = _screenButtonVisible
            If _Phonecall IsNot Nothing Then
                If TextBoxName.Text <> _Phonecall.Name Then TextBoxName.Text = _Phonecall.Name
                If TextBoxLocation.Text <> _Phonecall.Location Then TextBoxLocation.Text = _Phonecall.Location
                If TextBoxNumber.Text <> _Phonecall.Number Then TextBoxNumber.Text = _Phonecall.Number
                If TextBoxPoint.Text <> _Phonecall.Point Then TextBoxPoint.Text = _Phonecall.Point
                If TextBoxPostalAddress.Text <> _Phonecall.PostalAddress Then TextBoxPostalAddress.Text = _Phonecall.PostalAddress
                If TextBoxPrizeDetails.Text <> _Phonecall.PrizeDetails Then TextBoxPrizeDetails.Text = _Phonecall.PrizeDetails
                ' Changing Checked raises CheckedChanged. Because _Updating is set, that handler
                ' skips the write-back but still updates the screened controls.
                If CheckBoxScreened.Checked <> _Phonecall.Screened Then CheckBoxScreened.Checked = _Phonecall.Screened
                SetCheckedScreenControlState()

                LoadCategoryImage()
                LoadRatingImage()
                LoadAlertLevelImage()
                LoadAgeImage()
                LoadGenderImage()
                LoadScreenedImage()
                ' The start time always uses the fixed day/month/year format with seconds. When a
                ' session is present, its line number is added after it.
                Dim labelText As String = String.Format("Call start: {0}", _Phonecall.StartTime.ToString("dd/MM/yyyy HH:mm:ss"))
                If _PhonecallSesssion IsNot Nothing Then
                    labelText &= ". Line: " & _PhonecallSesssion.LineNumber
                End If
                labelCallInfo.Text = labelText
                ToolTipCallInfo.SetToolTip(labelCallInfo, labelCallInfo.Text)
            Else
                TextBoxName.Text = ""
                TextBoxLocation.Text = ""
                TextBoxNumber.Text = ""
                TextBoxPoint.Text = ""
                TextBoxPostalAddress.Text = ""
                TextBoxPrizeDetails.Text = ""
                labelCallInfo.Text = String.Empty
                ToolTipCallInfo.SetToolTip(labelCallInfo, labelCallInfo.Text)

                CheckBoxScreened.Checked = False
                CheckBoxScreened.Image = Nothing
                ' One 24 by 24 thumbnail is built and shared by the three image buttons.
                Dim thumb As Drawing.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
                ButtonAlertLevel.Image = thumb
                ButtonRating.Text = "..."
                ButtonAge.Text = "..."
                ButtonGender.Image = thumb
                ButtonCategory.Image = thumb
            End If
        Finally
            ' This runs in Finally, so even an empty or failed refresh stamps the time that
            ' SetCall compares against. _Updating is always cleared here.
            _LastFocusSwitchTime = Now
            _Updating = False
        End Try
    End Sub

    Public ReadOnly Property CurrentCall() As PhonecallRecord
        Get
            Return _Phonecall
        End Get
    End Property

    ''' <summary>
    ''' Changes signalled by this client are ignored. A change to ScreenedButtonEnabled toggles the
    ''' screened controls, but only while the screen button is allowed at all. Any other change
    ''' refreshes the whole form, posted with BeginInvoke when raised off the UI thread.
    ''' </summary>
    Private Sub _Phonecall_PropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _Phonecall.PropertyChanged
        If e.SendingGuid = Globals.ClientGuid Then Exit Sub

        If e.PropertyName = CallLogEventArgs.PropertyType.ScreenedButtonEnabled AndAlso _screenButtonVisible Then
            Me.Invoke(New ScreededVisible(AddressOf SetScreenedVisibleControls), Convert.ToBoolean(e.PropertyValue))
        Else
            If Me.InvokeRequired Then
                Me.BeginInvoke(New MethodInvoker(AddressOf RefreshCallDetails))
            Else
                RefreshCallDetails()
            End If
        End If
    End Sub

    Private Sub SetScreenedVisibleControls(ByVal visible As Boolean)
        CheckBoxScreened.Visible = visible
        LabelScreened.Visible = visible
    End Sub

    Private Sub TextBoxLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxLocation.TextChanged
        If _Updating OrElse _Phonecall Is Nothing Then Exit Sub
        ' This is reached only for user typing, since RefreshCallDetails sets _Updating, and only
        ' with a current call in _Phonecall. The new value is stored and then signalled to other
        ' clients.
        _Phonecall.Location = TextBoxLocation.Text
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Location, _Phonecall.Location)
    End Sub

    ''' <summary>
    ''' Same pattern as the other text boxes: only user typing reaches the record, and each
    ''' keystroke is stored and signalled at once.
    ''' </summary>
    Private Sub TextBoxName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxName.TextChanged
        If _Updating OrElse _Phonecall Is Nothing Then Exit Sub
        _Phonecall.Name = TextBoxName.Text
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Name, _Phonecall.Name)
    End Sub

    Private Sub TextBoxNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNumber.TextChanged
        If _Updating OrElse _Phonecall Is Nothing Then Exit Sub
        _Phonecall.Number = TextBoxNumber.Text
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Number, _Phonecall.Number)
    End Sub

    Private Sub TextBoxPoint_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxPoint.TextChanged
        If _Updating OrElse _Phonecall Is Nothing Then Exit Sub
        _Phonecall.Point = TextBoxPoint.Text
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Point, _Phonecall.Point)
    End Sub

    Private Sub CheckBoxScreened_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxScreened.CheckedChanged
        ' The write-back happens only for a user click on a loaded call. The control state update
        ' after it runs in both cases.
        If Not _Updating AndAlso _Phonecall IsNot Nothing Then
            _Phonecall.Screened = CheckBoxScreened.Checked
            _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Screened, _Phonecall.Screened)
        End If
        SetCheckedScreenControlState()
    End Sub

    ''' <summary>
    ''' In Producer mode, the screened controls are hidden when the call is already screened, when
    ''' no device is found for the session's line, when that device has no sessions, or when the
    ''' device is not a local handset on a line that is not held. For example, an unchecked call on
    ''' a local handset whose line is active keeps them visible, while the same call on a held line
    ''' hides them. This method never shows the controls; RefreshCallDetails does that. In other
    ''' modes only the check box image is reloaded.
    ''' </summary>
    Private Sub SetCheckedScreenControlState()
        If _handsetMode = CallProvider.HandsetOperationMode.Producer Then
            ' value was Editable Or screened - bugger that, your screening it should lose focus
            ' and gain your screen icon, like everyone else
            If _PhonecallSesssion IsNot Nothing Then
                Dim line As VirtualLine = _CallProvider.FindLine(_PhonecallSesssion.PhonecallSessionGuid)
                Dim device As VirtualDevice = Nothing
                ' With no line, or no entry for its device, device stays Nothing; the test below
                ' covers that case.
                If line IsNot Nothing Then _CallProvider.Devices.TryGetValue(line.ActiveDevice, device)
                CheckBoxScreened.Image = Nothing
                If CheckBoxScreened.Checked _
                OrElse device Is Nothing _
                OrElse device.PhonecallSessions.Count = 0 _
                OrElse Not (device.LocalDevice AndAlso device.Handset AndAlso (line Is Nothing OrElse line.State <> VirtualLine.LineState.held)) Then
                    ' Hands focus back to the control that was active before the check box was
                    ' pressed, so hiding the check box does not leave focus on a hidden control.
                    If focusControl IsNot Nothing AndAlso focusControl.Enabled Then
                        focusControl.Focus()
                        focusControl = Nothing
                    End If
                    CheckBoxScreened.Visible = False
                    LabelScreened.Visible = False
                End If
            Else
                CheckBoxScreened.Visible = False
                LabelScreened.Visible = False
            End If
        Else
            LoadScreenedImage()
        End If
    End Sub

    Private Sub ButtonDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDial.Click
        RaiseEvent Dial(Me, EventArgs.Empty)
    End Sub

    Private Sub ButtonCopyToDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopyToDirectory.Click
        RaiseEvent CopyToDirectory(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Each selection handler stores the popup's choice, updates its button, and then signals the
    ''' change to other clients. The popups are opened only from button handlers that first require
    ''' a loaded call.
    ''' </summary>
    Private Sub _FormCallCategory_SelectionMade(ByVal sender As Object, ByVal e As EventArgs) Handles _FormCallCategory.SelectionMade
        _Phonecall.Category = _FormCallCategory.Selection
        LoadCategoryImage()
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Category, _Phonecall.Category)
    End Sub
    Private Sub _FormAgeCategory_SelectionMade(ByVal sender As Object, ByVal e As EventArgs) Handles _FormAgeCategory.SelectionMade
        _Phonecall.AgeRating = _FormAgeCategory.Selection
        LoadAgeImage()
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.AgeCategory, _Phonecall.AgeRating)
    End Sub
    Private Sub _FormCallRating_SelectionMade(ByVal sender As Object, ByVal e As EventArgs) Handles _FormCallRating.SelectionMade
        ' The rating popup uses "-" for no rating. Any other choice is read as a number, so "3"
        ' becomes byte 3 and is cast to RatingType.
        If _FormCallRating.Selection = "-" Then
            _Phonecall.Rating = PhonecallRecord.RatingType.None
        Else
            _Phonecall.Rating = CType(CByte(_FormCallRating.Selection), PhonecallRecord.RatingType)
        End If
        LoadRatingImage()
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Rating, _Phonecall.Rating)
    End Sub

    Private Sub _FormCallAlertLevel_SelectionMade(ByVal sender As Object, ByVal e As EventArgs) Handles _FormCallAlertLevel.SelectionMade
        _Phonecall.AlertLevel = _FormCallAlertLevel.Selection
        LoadAlertLevelImage()
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.AlertLevel, _Phonecall.AlertLevel)
    End Sub

    Private Sub _FormCallGender_SelectionMade(ByVal sender As Object, ByVal e As EventArgs) Handles _FormCallGender.SelectionMade
        _Phonecall.Gender = _FormCallGender.Selection
        LoadGenderImage()
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.Gender, _Phonecall.Gender)
    End Sub
    Private Sub ButtonCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCategory.Click
        If _Phonecall Is Nothing Then Exit Sub
        _FormCallCategory.Selection = _Phonecall.Category
        ' Each popup opens at screen coordinates just under the bottom-left corner of its button.
        _FormCallCategory.Location = PointToScreen(New Point(ButtonCategory.Left, ButtonCategory.Bottom))
        _FormCallCategory.ShowCategorySelection()
    End Sub
    Private Sub ButtonRating_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRating.Click
        If _Phonecall Is Nothing Then Exit Sub
        _FormCallRating.Selection = IIf(_Phonecall.Rating = PhonecallRecord.RatingType.None, "-", _Phonecall.Rating.ToString).ToString
        _FormCallRating.Location = PointToScreen(New Point(ButtonRating.Left, ButtonRating.Bottom))
        _FormCallRating.ShowRatingSelection()
    End Sub

    Private Sub ButtonAlertLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAlertLevel.Click
        If _Phonecall Is Nothing Then Exit Sub
        _FormCallAlertLevel.Selection = _Phonecall.AlertLevel
        _FormCallAlertLevel.Location = PointToScreen(New Point(ButtonAlertLevel.Left, ButtonAlertLevel.Bottom))
        _FormCallAlertLevel.ShowAlertLevelSelection()
    End Sub

    Private Sub ButtonGender_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGender.Click
        If _Phonecall Is Nothing Then Exit Sub
        _FormCallGender.Selection = _Phonecall.Gender
        _FormCallGender.Location = PointToScreen(New Point(ButtonGender.Left, ButtonGender.Bottom))
        _FormCallGender.ShowGenderSelection()
    End Sub

    Private Sub ButtonAge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAge.Click
        If _Phonecall Is Nothing Then Exit Sub
        _FormAgeCategory.Selection = _Phonecall.AgeRating
        Dim themLocation As Point = PointToScreen(New Point(ButtonAge.Left, ButtonAge.Bottom))
        Log.General.WriteLine("_FormAgeCategory location will be {0}, {1}", themLocation.X, themLocation.Y)
        _FormAgeCategory.Location = themLocation
        _FormAgeCategory.ShowRatingSelection()
    End Sub

    Private Sub LoadCategoryImage()
        Try
            ' A non-empty category is used as a resource name in Globals.ResourceManager. If the
            ' lookup fails, or returns something that is not a bitmap, the catch shows the
            ' full-size "none" image.
            If String.IsNullOrEmpty(_Phonecall.Category) Then
                ButtonCategory.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
            Else
                Dim obj As Object = Globals.ResourceManager.GetObject(_Phonecall.Category)
                ButtonCategory.Image = CType(obj, Drawing.Bitmap).GetThumbnailImage(24, 24, Nothing, Nothing)
            End If
        Catch ex As Exception
            Log.General.WriteError("LoadCategoryImage - {0}", ex.ToString)
            ButtonCategory.Image = My.Resources.category_none
        End Try
    End Sub

    Private Sub LoadRatingImage()
        Try
            ' A rating of None shows "..." in the normal font. Any other rating shows its numeric
            ' value in the bold 16 point font; for example, a value of 4 shows as "4".
            If _Phonecall.Rating = PhonecallRecord.RatingType.None OrElse _Phonecall.Rating = PhonecallRecord.RatingType.None Then
                ButtonRating.Font = _ButtonNormalFont
                ButtonRating.Text = "..."
            Else
                ButtonRating.Font = _RatingBoldFont
                ButtonRating.Text = CType(_Phonecall.Rating, Byte).ToString
            End If
        Catch ex As Exception
            Log.General.WriteError("LoadRatingImage - {0}", ex.ToString)
            ButtonRating.Image = My.Resources.category_none
        End Try
    End Sub

    Private Sub LoadAlertLevelImage()
        Try
            If _Phonecall.AlertLevel = PhonecallRecord.AlertType.None _
            Or _Phonecall.AlertLevel = PhonecallRecord.AlertType.None Then
                ButtonAlertLevel.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
            Else
                ' Banned and Warning each map to their own icon. Any other value leaves the
                ' button's previous image in place.
                Select Case _Phonecall.AlertLevel
                    Case PhonecallRecord.AlertType.Banned
                        ButtonAlertLevel.Image = My.Resources.forbidden48.GetThumbnailImage(24, 24, Nothing, Nothing)
                    Case PhonecallRecord.AlertType.None
                        ButtonAlertLevel.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
                    Case PhonecallRecord.AlertType.Warning
                        ButtonAlertLevel.Image = My.Resources.warning48.GetThumbnailImage(24, 24, Nothing, Nothing)
                End Select
            End If

        Catch ex As Exception
            Log.General.WriteError("LoadAlertLevelImage - {0}", ex.ToString)
            ButtonAlertLevel.Image = My.Resources.category_none
        End Try
    End Sub

    Private Sub LoadGenderImage()
        Try
            If _Phonecall.Gender = PhonecallRecord.GenderType.None _
            Or _Phonecall.Gender = PhonecallRecord.GenderType.None Then
                ButtonGender.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
            Else
                ' Male and Female use ready-made 24 pixel images from the resources, so no
                ' thumbnail is built for them.
                Select Case _Phonecall.Gender
                    Case PhonecallRecord.GenderType.None
                        ButtonGender.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
                    Case PhonecallRecord.GenderType.Male
                        ButtonGender.Image = My.Resources.Resources.male24
                    Case PhonecallRecord.GenderType.Female
                        ButtonGender.Image = My.Resources.Resources.female24
                End Select
            End If
        Catch ex As Exception
            Log.General.WriteError("LoadGenderImage - {0}", ex.ToString)
            ButtonGender.Image = My.Resources.category_none
        End Try
    End Sub

    Private Sub LoadScreenedImage()
        Try
            ' A screened call shows the check image; an unscreened one shows the blank thumbnail.
            ' On failure the full-size blank image is used.
            If _Phonecall.Screened Then
                CheckBoxScreened.Image = My.Resources.Resources.check2
            Else
                CheckBoxScreened.Image = My.Resources.category_none.GetThumbnailImage(24, 24, Nothing, Nothing)
            End If
        Catch ex As Exception
            Log.General.WriteError("LoadScreenedImage - {0}", ex.ToString)
            CheckBoxScreened.Image = My.Resources.category_none
        End Try
    End Sub

    Private Sub LoadAgeImage()
        Try
            ' NotSpecified shows "..." in the normal font. Each other age category is shown as its
            ' range in bold 12 point, for example EighteenToTwentyFour as "18-24".
            If _Phonecall.AgeRating = PhonecallRecord.AgeCategory.NotSpecified _
            OrElse _Phonecall.AgeRating = PhonecallRecord.AgeCategory.NotSpecified Then
                ButtonAge.Font = _ButtonNormalFont
                ButtonAge.Text = "..."
            Else
                ButtonAge.Font = _AgeBoldFont
                Select Case _Phonecall.AgeRating
                    Case PhonecallRecord.AgeCategory.LessThan18
                        ButtonAge.Text = "< 18"
                    Case PhonecallRecord.AgeCategory.EighteenToTwentyFour
                        ButtonAge.Text = "18-24"
                    Case PhonecallRecord.AgeCategory.TwentyFiveToThirtySix
                        ButtonAge.Text = "25-36"
                    Case PhonecallRecord.AgeCategory.ThirtySevenToFortyEight
                        ButtonAge.Text = "37-48"
                    Case PhonecallRecord.AgeCategory.FortyNineToSixtyFour
                        ButtonAge.Text = "49-64"
                    Case PhonecallRecord.AgeCategory.OverSixtyFive
                        ButtonAge.Text = "65+"
                End Select
            End If
        Catch ex As Exception
            Log.General.WriteError("LoadAgeImage - {0}", ex.ToString)
            ButtonAge.Image = My.Resources.category_none
        End Try
    End Sub

    Public Sub DragDropped(ByVal e As System.Windows.Forms.DragEventArgs) Implements IDragTarget.DragDropped
        ' The drop rules must match GetDragEffect. A line is accepted only with a controllable
        ' session; a call on a device is accepted when it has a phonecall session.
        If e.Data.GetDataPresent(GetType(VisualLine)) Then
            Dim line As VisualLine = CType(e.Data.GetData(GetType(VisualLine)), VisualLine)
            If line.VirtualLine.HasControlableSession Then
                ' A dropped line or call is loaded with focus, and not from the active-call path,
                ' so the skip check in SetCall does not apply.
                SetCall(line.VirtualLine.PhonecallSession.Phonecall, line.VirtualLine.PhonecallSession, True, False, False)
            End If
        ElseIf e.Data.GetDataPresent(GetType(VisualDevice.CallOnDevice)) Then
            Dim call1 As VisualDevice.CallOnDevice = CType(e.Data.GetData(GetType(VisualDevice.CallOnDevice)), VisualDevice.CallOnDevice)
            If call1.Phonecall IsNot Nothing Then SetCall(call1.Phonecall.Phonecall, call1.Phonecall, True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Sets the cursor effect during a drag. The data is tested first as a VisualLine and then as a
    ''' CallOnDevice, and anything else is refused.
    ''' </summary>
    Public Function GetDragEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects Implements IDragTarget.GetDragEffect
        If e.Data.GetDataPresent(GetType(VisualLine)) Then
            Dim line As VisualLine = CType(e.Data.GetData(GetType(VisualLine)), VisualLine)
            If line.VirtualLine.HasControlableSession Then
                Return DragDropEffects.Move
            Else
                Return DragDropEffects.None
            End If
        ElseIf e.Data.GetDataPresent(GetType(VisualDevice.CallOnDevice)) Then
            Dim call1 As VisualDevice.CallOnDevice = CType(e.Data.GetData(GetType(VisualDevice.CallOnDevice)), VisualDevice.CallOnDevice)
            Return If(call1.Phonecall Is Nothing, DragDropEffects.None, DragDropEffects.Move)
        Else
            Return DragDropEffects.None
        End If
    End Function

    Private Sub TextBoxPostalAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxPostalAddress.TextChanged
        If _Updating OrElse _Phonecall Is Nothing Then Exit Sub
        _Phonecall.PostalAddress = TextBoxPostalAddress.Text
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.PostalAddress, _Phonecall.PostalAddress)
    End Sub

    Private Sub TextBoxPrizeDetails_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxPrizeDetails.TextChanged
        If _Updating OrElse _Phonecall Is Nothing Then Exit Sub
        _Phonecall.PrizeDetails = TextBoxPrizeDetails.Text
        _Phonecall.SignalPropertyChanged(CallLogEventArgs.PropertyType.PrizeDetails, _Phonecall.PrizeDetails)
    End Sub

    Private Sub ButtonSendPrizeInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSendPrizeInfo.Click
        ' In the XScreen flavour, a Lite licence blocks sending and shows a licensing message.
        If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour AndAlso Licensing.Lite Then
            BBMessageBox.Show(String.Format(My.Resources.LicensingLiteGeneric, "Sending prize info"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            If Not String.IsNullOrEmpty(_SmtpServer) AndAlso Not String.IsNullOrEmpty(_PrizeWinnerEmail) Then
                ' The Using block disposes the SMTP client and the message even when Send throws.
                Using smtp As New System.Net.Mail.SmtpClient(_SmtpServer), message As New System.Net.Mail.MailMessage(_EmailFrom, _PrizeWinnerEmail)
                    message.Subject = String.Format(My.Resources.PrizeWinnerSubject, _Phonecall.Name)

                    ' A template file in the common application data folder takes precedence over
                    ' the built-in template.
                    If IO.File.Exists(_WinnerTemplate) Then
                        message.Body = My.Computer.FileSystem.ReadAllText(_WinnerTemplate)
                    Else
                        message.Body = (My.Resources.PrizeWinnerTemplate)
                    End If

                    ' Placeholders are replaced with the caller's details, so each "%name" becomes
                    ' the record's Name. Any failure, including a send error, is logged and shown
                    ' in a message box.
                    message.Body = message.Body.Replace("%name", _Phonecall.Name)
                    message.Body = message.Body.Replace("%address", _Phonecall.PostalAddress)
                    message.Body = message.Body.Replace("%number", _Phonecall.Number)
                    message.Body = message.Body.Replace("%prize", _Phonecall.PrizeDetails)
                    smtp.Send(message)
                End Using
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
            BBMessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub ButtonRating_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRating.MouseHover
        If _Phonecall Is Nothing Then Exit Sub
        buttonToolTip.SetToolTip(ButtonRating, _Phonecall.RatingText)
    End Sub

    Private Sub ButtonAlertLevel_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAlertLevel.MouseHover
        If _Phonecall Is Nothing Then Exit Sub
        buttonToolTip.SetToolTip(ButtonAlertLevel, _Phonecall.AlertLevelText)
    End Sub

    Private Sub ButtonHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHistory.Click

        If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour AndAlso Licensing.Lite Then
            BBMessageBox.Show(String.Format(My.Resources.LicensingLiteGeneric, "Caller history"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The dialog is filled with the provider and the current call, then shown modally. Its
        ' Dial event is passed on by the handler below.
        _DialogCallerHistory.Populate(_CallProvider, _Phonecall)
        _DialogCallerHistory.ShowDialog()
    End Sub

    Private Sub _DialogCallerHistory_Dial() Handles _DialogCallerHistory.Dial
        RaiseEvent Dial(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Stores the handset mode and whether the screen button may be shown; later refreshes and
    ''' property changes read both. Producer mode swaps the label text, turns off its AutoSize and
    ''' clears the check box image. Other modes apply the visibility straight away.
    ''' </summary>
    Public Sub SetScreenHoldLabel(ByVal handsetOperationMode As CallProvider.HandsetOperationMode, ByVal buttonVisible As Boolean)
        _handsetMode = handsetOperationMode
        _screenButtonVisible = buttonVisible
        If _handsetMode = CallProvider.HandsetOperationMode.Producer Then
            LabelScreened.Text = My.Resources.ScreenedHold
            LabelScreened.AutoSize = False
            CheckBoxScreened.Image = Nothing
        Else
            LabelScreened.Visible = _screenButtonVisible
            CheckBoxScreened.Visible = _screenButtonVisible
        End If
    End Sub

    Private Sub CheckBoxScreened_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CheckBoxScreened.MouseDown
        ' MouseDown fires before the check box takes focus, so ActiveControl is still the control
        ' the user was working in.
        focusControl = ActiveControl
    End Sub

    ''' <summary>
    ''' Double-clicking the panel drops the current call and blanks every field.
    ''' </summary>
    Private Sub TableLayoutPanel1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableLayoutPanel1.DoubleClick
        StopEditingCall()
        RefreshCallDetails()
    End Sub
End Class
