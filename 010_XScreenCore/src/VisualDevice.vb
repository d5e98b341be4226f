' Draws one phone device as a row of call slots, a colour-coded state and an output-level bar, and
' keeps them in step with a VirtualDevice and an optional AudioDevice. Events from both arrive on
' other threads and are passed to the UI thread with BeginInvoke before labels, column widths,
' state and icons are changed. The State setter is the single place that picks the background
' colour and starts or stops the ringtone, so availability and fader changes reapply it with State
' = State. When the control is controllable, every child forwards mouse and drag events to it, and
' IDragSource and IDragTarget turn drops into holds, transfers, hangups, locks and dials.
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports PhoneBOX.Audio
Imports System.IO
Imports System.Threading

Public Partial Class VisualDevice
    Inherits UserControl
    Implements IDragTarget
    Implements IDragSource

    ''' <summary>
    ''' Set only when a ringtone file actually started playing and cleared by StopRingingTone, so
    ''' repeated State sets neither restart nor stop the tone twice.
    ''' </summary>
    Private _Ringing As Boolean
    ''' <summary>
    ''' Serialises session add, remove and audio start so the state and audio calls for one session
    ''' change finish before the next begins.
    ''' </summary>
    Private ReadOnly SyncRoot As New Object
    ''' <summary>
    ''' These two events are raised only by TransferCallSpecial, in the order ChangeActiveDevice and
    ''' then ClickLineFromDevices.
    ''' </summary>
    Friend Event ChangeActiveDevice As EventHandler(Of DeviceEventArgs)
    Friend Event ClickLineFromDevices As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Raised from any child control's click, carrying the session under the clicked label, which
    ''' GetPhoneCall resolves and which may be Nothing.
    ''' </summary>
    Public Event Clicked As EventHandler(Of PhonecallMouseEventArgs)
    Public Event RecordingAvailableChange As EventHandler(Of PhoneBOX.Audio.RecordingAvailableEventArgs)
    ''' <summary>
    ''' Raised on every State assignment, including the State = State reapply calls, so handlers
    ''' must cope with an unchanged value.
    ''' </summary>
    Public Event StateChanged As EventHandler
    ''' <summary>
    ''' Carries the child control that saw the move as sender, so the drag source handler subscribed
    ''' in the constructor knows which call label the drag began on.
    ''' </summary>
    Public Event ControlMouseMove As EventHandler(Of System.Windows.Forms.MouseEventArgs)
    ''' <summary>
    ''' The virtual device must be linked before UpdateAvailability, the State setter and
    ''' ToggleCallDetailVisiblity run, because each of them reads _VirtualDevice; DeviceName must be
    ''' set before SelectedDeviceIndicatorVisible, which switches on it.
    ''' </summary>
    Public Sub New(ByVal audioDevice As AudioDevice, ByVal deviceNumber As Integer, ByVal deviceName As String, ByVal virtualDevice As VirtualDevice, ByVal controllable As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            ' Add any initialization after the InitializeComponent() call.
            Dim strw As String = IniFile.GetIniSetting(Globals.SettingsInifile, "layout", "DeviceWidth", "490")
            ' Both values come from the "layout" section of the settings file, with defaults of
            ' 490 by 60 pixels.
            Dim strh As String = IniFile.GetIniSetting(Globals.SettingsInifile, "layout", "DeviceHeight", "60")
            Me.Size = New Size(Convert.ToInt32(strw), Convert.ToInt32(strh))
        Catch ex As Exception
            ' A setting that is not a number makes Convert.ToInt32 throw, so the size from the
            ' designer stays and is logged.
            Log.General.WriteError("Error setting device width - W{0}, H{1}", Me.Width, Me.Height)
        End Try

        ' Keeps the idle text, the recording-edit icon and the conference icon on top of the call
        ' labels that share their area.
        LabelIdle.BringToFront()
        PictureBoxEditWav.BringToFront()
        PictureBoxConference.BringToFront()

        _AudioDevice = audioDevice
        _DeviceNumber = deviceNumber

        _VirtualDevice = virtualDevice
        ' The back link lets the virtual device reach this control, and the drag code uses it to
        ' read another device's IsControllable.
        _VirtualDevice.VisualDevice = Me

        _isControllable = controllable
        ' Only controllable devices get the child event forwarding; a display-only device never
        ' raises Clicked or takes part in drag and drop through its children.
        If _isControllable Then HandleMouseEvents(Me.Controls)

        _DeviceName = deviceName
        LabelLinenumber.Tag = deviceName
        LabelLinenumber.Text = String.Empty
        ' Names "A" to "G" get numbered grey bullets and "H" a handset bullet; any other name is
        ' shown as text, and the label's Tag keeps the name in every case.
        Select Case deviceName
            Case "A"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_1
            Case "B"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_2
            Case "C"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_3
            Case "D"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_4
            Case "E"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_5
            Case "F"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_6
            Case "G"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_7
            Case "H"
                LabelLinenumber.Image = My.Resources.bullet_square_grey_handset
            Case Else
                LabelLinenumber.Text = deviceName
        End Select


        ' Without an audio device the control counts as available, so it never shows the
        ' not-registered text.
        If audioDevice IsNot Nothing Then
            _Available = audioDevice.Available
        Else
            _Available = True
        End If

        ' UpdateAvailability already applies State = State, and the explicit idle assignment that
        ' follows sets the real starting state and colour.
        UpdateAvailability()
        Me.State = DeviceState.idle
        UpdateEditIcon()
        ToggleCallDetailVisiblity()
        UpdateConferenceIcon()

        SelectedDeviceIndicatorVisible = False

        ' The level meter is shown only in the XScreen flavour.
        If Not Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
            PictureBoxLevel.Visible = False
        End If

        ' DragSourceHandler and DragTargetHandler attach to this control; the mouse moves from the
        ' children reach the source handler through ControlMouseMove.
        If _isControllable Then
            Dim h As DragSourceHandler = DragSourceHandler.Handle(Me)
            AddHandler ControlMouseMove, AddressOf h.MouseMove

            DragTargetHandler.Handle(Me)
        End If

        ' The column at index 6 is collapsed to zero width when there is no audio device or when
        ' it is a handset.
        If audioDevice Is Nothing Then
            TableLayoutPanelCall.ColumnStyles(6).Width = 0
        ElseIf TypeOf Me.AudioDevice Is AudioDeviceHandset Then
            TableLayoutPanelCall.ColumnStyles(6).Width = 0
        End If
    End Sub

    ''' <summary>
    ''' WithEvents wires the Handles _VirtualDevice.* methods below; these handlers can run on
    ''' threads other than the UI thread.
    ''' </summary>
    Private WithEvents _VirtualDevice As VirtualDevice
    Public ReadOnly Property VirtualDevice() As VirtualDevice
        Get
            Return _VirtualDevice
        End Get
    End Property

    Private _DeviceNumber As Integer
    Public ReadOnly Property DeviceNumber() As Integer
        Get
            Return _DeviceNumber
        End Get
    End Property

    Private _isControllable As Boolean
    Public ReadOnly Property IsControllable() As Boolean
        Get
            Return _isControllable
        End Get
    End Property

    ''' <summary>
    ''' Walks the whole child tree. A Button gets no handlers, but the recursion below still runs
    ''' for its own children.
    ''' </summary>
    Private Sub HandleMouseEvents(ByVal controls As System.Windows.Forms.Control.ControlCollection)
        Dim ctl As Control
        For Each ctl In controls
            If TypeOf (ctl) Is Button Then
            Else
                'Dont register events on buttons - makes the usercontrol un-useable...
                AddHandler ctl.MouseClick, AddressOf Ctl_MouseClick
                AddHandler ctl.DragDrop, AddressOf Ctl_DragDrop
                AddHandler ctl.DragEnter, AddressOf Ctl_DragEnter
                AddHandler ctl.DragLeave, AddressOf Ctl_DragLeave
                AddHandler ctl.DragOver, AddressOf Ctl_DragOver
                AddHandler ctl.GiveFeedback, AddressOf Ctl_GiveFeedback
                AddHandler ctl.MouseDown, AddressOf Ctl_MouseDown
                AddHandler ctl.MouseMove, AddressOf Ctl_MouseMove
                AddHandler ctl.MouseUp, AddressOf Ctl_MouseUp
            End If

            ' The recursion sits outside the If so children nested in any container are reached,
            ' however deep.
            HandleMouseEvents(ctl.Controls)

        Next ctl
    End Sub

#Region " Mouse event/drag/drop handlers "
    ''' <summary>
    ''' Each forwarder hands a child's event to this control's own On* method, so a drag or mouse
    ''' press on a label acts as if it happened on the UserControl itself.
    ''' </summary>
    Private Sub Ctl_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
        Me.OnGiveFeedback(e)
    End Sub
    Private Sub Ctl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Unlike the other forwarders this raises an event and keeps the child as sender, not this
    ''' control.
    ''' </summary>
    Private Sub Ctl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent ControlMouseMove(sender, e)
    End Sub
    Private Sub Ctl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.OnMouseUp(e)
    End Sub
    Private Sub Ctl_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Me.OnDragDrop(e)
    End Sub
    Private Sub Ctl_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Me.OnDragEnter(e)
    End Sub
    Private Sub Ctl_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Me.OnDragOver(e)
    End Sub
    Private Sub Ctl_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
        Me.OnDragLeave(e)
    End Sub

#End Region

    ''' <summary>
    ''' Fills at most four label pairs in the order the session values are enumerated; any fifth
    ''' session gets no labels. GetPhoneCall copies the values in the same order, so label pair n
    ''' and session n stay matched.
    ''' </summary>
    Private Sub UpdateCallLabels()
        Try
            Me.SuspendLayout()
            Dim i As Integer

            For Each session As PhonecallSession In Me.VirtualDevice.PhonecallSessions.Values
                Select Case i
                    Case 0
                        UpdateCallLabels(session, Me.LabelName1, Me.LabelLocation1)
                    Case 1
                        UpdateCallLabels(session, Me.LabelName2, Me.LabelLocation2)
                    Case 2
                        UpdateCallLabels(session, Me.LabelName3, Me.LabelLocation3)
                    Case 3
                        UpdateCallLabels(session, Me.LabelName4, Me.LabelLocation4)
                End Select

                ' The counter keeps rising past 3, so sessions after the fourth match no Case and
                ' are skipped.
                i += 1
            Next session
        Finally
            Me.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' With no caller name the number goes in the name label and the location below it. With a
    ''' name, the location is shown below it, or the number when the location is empty. Example:
    ''' name "", number "123", location "X" shows "123" above "X".
    ''' </summary>
    Private Sub UpdateCallLabels(ByVal phonecallSession As PhonecallSession, ByVal labelName As Label, ByVal labelLocation As Label)
        If String.IsNullOrEmpty(phonecallSession.Phonecall.Name) = True Then
            labelName.Text = phonecallSession.Phonecall.Number
            labelLocation.Text = phonecallSession.Phonecall.Location
        Else
            labelName.Text = phonecallSession.Phonecall.Name
            If String.IsNullOrEmpty(phonecallSession.Phonecall.Location) = True Then
                labelLocation.Text = phonecallSession.Phonecall.Number
            Else
                labelLocation.Text = phonecallSession.Phonecall.Location
            End If
        End If
    End Sub

    ''' <summary>
    ''' True while the virtual device has at least one session; UpdateEditIcon reads it to hide the
    ''' recording icon during calls.
    ''' </summary>
    Private _CallDetailsVisible As Boolean
    ''' <summary>
    ''' Sizes the call table to the session count: column 2 is the first call, columns 3 to 5 the
    ''' second to fourth, and column 1 the codec. It must run after every session add, remove or
    ''' establish, and it ends with UpdateEditIcon because that depends on the flag set first.
    ''' </summary>
    Private Sub ToggleCallDetailVisiblity()
        Try
            _CallDetailsVisible = Me.VirtualDevice.PhonecallSessions.Count > 0
            Me.SuspendLayout()

            ' Boxes the line-number label while calls are present and removes the box when idle.
            LabelLinenumber.BorderStyle = CType(IIf(_CallDetailsVisible, BorderStyle.FixedSingle, BorderStyle.None), Integer)

            LabelName1.Visible = _CallDetailsVisible
            LabelLocation1.Visible = _CallDetailsVisible

            ' The conference toggle is shown only while idle, only if the device allows calls
            ' (MAXCALLS > 0), and never on a handset.
            PictureBoxConference.Visible = (Not _CallDetailsVisible AndAlso _VirtualDevice.MAXCALLS > 0 AndAlso Not _VirtualDevice.Handset)

            LabelIdle.Visible = Not _CallDetailsVisible

            ' Example: with 3 sessions, columns 2, 3 and 4 get 33.3 percent each, column 5 is
            ' collapsed and the codec column is hidden. The codec column appears only for a single
            ' call.
            Select Case Me.VirtualDevice.PhonecallSessions.Count
                Case 0, 1
                    TableLayoutPanelCall.ColumnStyles(5).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(5).Width = 0

                    TableLayoutPanelCall.ColumnStyles(4).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(4).Width = 0

                    TableLayoutPanelCall.ColumnStyles(3).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(3).Width = 0

                    TableLayoutPanelCall.ColumnStyles(2).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(2).Width = 100

                    ' The codec column is shown only once the first session has remote audio
                    ' details; before that it stays at zero width.
                    If _VirtualDevice.FirstSession IsNot Nothing AndAlso _VirtualDevice.FirstSession.RemoteAudioDetails IsNot Nothing Then
                        Try
                            ' The best-fit codec is the one chosen from the remote audio details
                            ' and the supported codec list; DTMF and non-implemented results hide
                            ' the column, and any other codec shows its name at 200 pixels.
                            Dim tmpDef As CodecDefinition = Globals.AudioControl.GetBestFitCodecDefinition(_VirtualDevice.FirstSession.RemoteAudioDetails, Globals.SupportedCodecs)
                            Select Case tmpDef.Codec
                                Case CodecDefinition.Codecs.DTMF, CodecDefinition.Codecs.NonImplementedCodec
                                    TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                                    TableLayoutPanelCall.ColumnStyles(1).Width = 0
                                Case Else
                                    TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                                    TableLayoutPanelCall.ColumnStyles(1).Width = 200
                                    LabelCodec.Text = tmpDef.GetCodec()
                            End Select
                        Catch ex As Exception
                            TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                            TableLayoutPanelCall.ColumnStyles(1).Width = 200
                            LabelCodec.Text = ex.Message
                        End Try
                    Else
                        TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                        TableLayoutPanelCall.ColumnStyles(1).Width = 0
                    End If

                ' Two calls split the table 50/50 and the codec column is hidden.
                Case 2
                    TableLayoutPanelCall.ColumnStyles(5).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(5).Width = 0

                    TableLayoutPanelCall.ColumnStyles(4).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(4).Width = 0

                    TableLayoutPanelCall.ColumnStyles(3).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(3).Width = 50

                    TableLayoutPanelCall.ColumnStyles(2).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(2).Width = 50

                    TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(1).Width = 0

                ' Three calls share the table in equal thirds.
                Case 3
                    TableLayoutPanelCall.ColumnStyles(5).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(5).Width = 0

                    TableLayoutPanelCall.ColumnStyles(4).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(4).Width = 33.3

                    TableLayoutPanelCall.ColumnStyles(3).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(3).Width = 33.3

                    TableLayoutPanelCall.ColumnStyles(2).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(2).Width = 33.3

                    TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(1).Width = 0

                ' Four calls get 25 percent each, filling every call column.
                Case 4
                    TableLayoutPanelCall.ColumnStyles(5).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(5).Width = 25

                    TableLayoutPanelCall.ColumnStyles(4).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(4).Width = 25

                    TableLayoutPanelCall.ColumnStyles(3).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(3).Width = 25

                    TableLayoutPanelCall.ColumnStyles(2).SizeType = SizeType.Percent
                    TableLayoutPanelCall.ColumnStyles(2).Width = 25

                    TableLayoutPanelCall.ColumnStyles(1).SizeType = SizeType.Absolute
                    TableLayoutPanelCall.ColumnStyles(1).Width = 0
                ' Five or more sessions throw NotSupportedException; the Finally still resumes
                ' layout, and the callers catch and log the exception.
                Case Else
                    Throw New NotSupportedException()

            End Select
            ' Refreshes the recording icon now that _CallDetailsVisible has its new value.
            UpdateEditIcon()
        Finally
            Me.ResumeLayout()
        End Try
    End Sub

    Private _SelectedDeviceIndicatorVisible As Boolean
    ''' <summary>
    ''' Swaps the line-number bullet between the yellow (selected) and grey images. It changes only
    ''' the image, so a name shown as text by the constructor remains as well.
    ''' </summary>
    Public Property SelectedDeviceIndicatorVisible() As Boolean
        Get
            Return _SelectedDeviceIndicatorVisible
        End Get
        Set(ByVal value As Boolean)
            _SelectedDeviceIndicatorVisible = value
            If Me._SelectedDeviceIndicatorVisible = True Then
                Select Case DeviceName
                    Case "A"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_1
                    Case "B"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_2
                    Case "C"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_3
                    Case "D"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_4
                    Case "E"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_5
                    Case "F"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_6
                    Case "G"
                        LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_7
                    ' Names other than "A" to "G", including "H", take their bullet from the
                    ' virtual device's type; a type outside the four listed leaves the image
                    ' unchanged.
                    Case Else
                        Select Case Me._VirtualDevice.DeviceType
                            Case VirtualDevice.DeviceTypes.Handset
                                LabelLinenumber.Image = My.Resources.bullet_square_yellow_handset
                            Case VirtualDevice.DeviceTypes.Headset
                                LabelLinenumber.Image = My.Resources.bullet_square_yellow_headset
                            Case VirtualDevice.DeviceTypes.Hybrid
                                LabelLinenumber.Image = My.Resources.bullet_square_yellow_device_8
                            Case VirtualDevice.DeviceTypes.None
                                LabelLinenumber.Image = My.Resources.deviceSelected
                        End Select

                End Select

            Else
                ' The grey branch repeats the same mapping with the unselected images.
                Select Case DeviceName
                    Case "A"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_1
                    Case "B"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_2
                    Case "C"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_3
                    Case "D"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_4
                    Case "E"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_5
                    Case "F"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_6
                    Case "G"
                        LabelLinenumber.Image = My.Resources.bullet_square_grey_device_7
                    Case Else
                        Select Case Me._VirtualDevice.DeviceType
                            Case VirtualDevice.DeviceTypes.Handset
                                LabelLinenumber.Image = My.Resources.bullet_square_grey_handset
                            Case VirtualDevice.DeviceTypes.Headset
                                LabelLinenumber.Image = My.Resources.bullet_square_grey_headset
                            Case VirtualDevice.DeviceTypes.Hybrid
                                LabelLinenumber.Image = My.Resources.bullet_square_grey_device_8
                            Case VirtualDevice.DeviceTypes.None
                                LabelLinenumber.Image = My.Resources.deviceNotSelected
                        End Select
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Delegates are built once in fields and reused for every BeginInvoke, so the handlers pass
    ''' cross-thread work to the UI thread without building a new delegate each time.
    ''' </summary>
    Public Delegate Sub SessionDelegate(ByVal phonecallsession As PhonecallSession)
    Private _SessionAdded As SessionDelegate = New SessionDelegate(AddressOf Me.SessionAdded)
    Private Delegate Sub SessionRemovedDelegate(ByVal phonecallGuid As Guid)
    Private _SessionRemoved As SessionRemovedDelegate = New SessionRemovedDelegate(AddressOf Me.SessionRemoved)
    Private _StartAudio As SessionDelegate = New SessionDelegate(AddressOf Me.StartAudio)

    ''' <summary>
    ''' More than one session means a conference and otherwise the device is active; the audio
    ''' device, if any, then starts audio for the given session. The level history is cleared
    ''' afterwards so the meter does not show peaks from before the call.
    ''' </summary>
    Private Sub StartAudio(ByVal session As PhonecallSession)
        Try
            SyncLock SyncRoot
                Log.General.WriteLine("{0} - Start audio", Me.ToString)
                If _VirtualDevice.PhonecallSessions.Count > 1 Then
                    Me.State = DeviceState.conferenced
                Else
                    Me.State = DeviceState.active
                End If
                If Not _AudioDevice Is Nothing Then
                    _AudioDevice.StartAudio(session)
                End If
            End SyncLock

            ' The level queue has its own lock because WaveOutLevel fills it from the audio thread
            ' while the paint handler reads it.
            SyncLock _WaveOutLevelsLock
                _WaveOutLevels.Clear()
            End SyncLock
        Catch ex As Exception
            Log.General.WriteError("StartAudio - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Failures are logged and not raised, so a bad click never reaches the form.
    ''' </summary>
    Private Sub Ctl_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim session As PhonecallSession = GetPhoneCall(sender)
            RaiseEvent Clicked(Me, New PhonecallMouseEventArgs(session, e))
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a clicked child to a session. No sessions gives Nothing, one session is returned
    ''' whatever was clicked, and with several the label pair picks the slot. Any other child, such
    ''' as the idle label, gives Nothing.
    ''' </summary>
    Private Function GetPhoneCall(ByVal sender As Object) As PhonecallSession
        If Me.VirtualDevice.PhonecallSessions.Count = 0 Then Return Nothing

        ' Copies the values so they can be indexed by slot, in the same enumeration order
        ' UpdateCallLabels used to fill the labels.
        Dim columns(Me.VirtualDevice.PhonecallSessions.Count - 1) As PhonecallSession
        Me.VirtualDevice.PhonecallSessions.Values.CopyTo(columns, 0)
        ' With a single call any part of the control stands for that call, since only the first
        ' label pair is visible.
        If Me.VirtualDevice.PhonecallSessions.Count = 1 Then
            Return columns(0)
        End If

        If sender Is Me.LabelName1 OrElse sender Is Me.LabelLocation1 Then
            Return columns(0)
        ElseIf sender Is Me.LabelName2 OrElse sender Is Me.LabelLocation2 Then
            Return columns(1)
        ElseIf sender Is Me.LabelName3 OrElse sender Is Me.LabelLocation3 Then
            Return columns(2)
        ElseIf sender Is Me.LabelName4 OrElse sender Is Me.LabelLocation4 Then
            Return columns(3)
        End If

        Return Nothing
    End Function

    Private _State As DeviceState
    Public Enum DeviceState
        idle
        ringing
        active
        conferenced
    End Enum
    ''' <summary>
    ''' Setting the value applies the background colour, starts or stops the ringtone and raises
    ''' StateChanged; assigning the current value again is the way to reapply colour after
    ''' availability or fader changes.
    ''' </summary>
    Public Property State() As DeviceState
        Get
            Return _State
        End Get
        Set(ByVal Value As DeviceState)
            _State = Value
            Select Case _State
                Case DeviceState.idle
                    ' Idle uses the idle colour only when available, otherwise the unavailable
                    ' colour.
                    If _Available Then
                        Me.BackColor = VisualLine.IdleColour
                    Else
                        Me.BackColor = VisualLine.UnavailableColour
                    End If
                Case DeviceState.ringing
                    Me.BackColor = Color.DeepSkyBlue
                Case DeviceState.active, DeviceState.conferenced
                    ' Active and conferenced share the virtual device's current active colour,
                    ' which can differ between calls, which is why fader changes reapply the
                    ' state.
                    Me.BackColor = Me.VirtualDevice.ActiveColourCurrent
                ' Orange is used only for a value outside the four enum members.
                Case Else
                    Me.BackColor = Color.Orange
            End Select

            ' The Solo flavour always rings locally. Other flavours ring only when the call
            ' provider is Vx-based and the device is a handset, and then only while ringing.
            Select Case Globals.ApplicationFlavour
                Case IApplicationType.FunctionalityFlavour.SoloFlavour
                    If Me.State = DeviceState.ringing Then
                        If Not _Ringing Then StartRingingTone()
                    Else
                        If _Ringing Then StopRingingTone()
                    End If
                Case Else
                    ' And does not short-circuit, so _VirtualDevice.Handset is read even when the
                    ' Vx flag is False.
                    If Globals.VxBasedCallProvider And _VirtualDevice.Handset Then
                        If Me.State = DeviceState.ringing Then
                            If Not _Ringing Then StartRingingTone()
                        Else
                            If _Ringing Then StopRingingTone()
                        End If
                    End If
            End Select

            ' Raised after colour and ringtone are settled, so handlers see the final appearance.
            RaiseEvent StateChanged(Me, EventArgs.Empty)
        End Set
    End Property


    ''' <summary>
    ''' Opens an editor on a temporary copy of the last recording, so the recording file itself is
    ''' not passed to the editor.
    ''' </summary>
    Private Sub PictureBoxEditWav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBoxEditWav.Click
        Try
            ' On an XScreen buddy the recording may not have arrived yet; the message is shown,
            ' and because the file is still missing the code below logs a warning instead of
            ' editing.
            If File.Exists(_RecordingFileName) = False AndAlso Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour AndAlso Globals.IsBuddy = True Then
                VelroTo.Common.BBMessageBox.Show("This call recording is still being retrieved from the master.", System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If

            ' GetTempFileName creates an empty file, which is deleted before the copy; the copy
            ' also overwrites in any case.
            Dim tmpFile As String = My.Computer.FileSystem.GetTempFileName
            If File.Exists(_RecordingFileName) Then
                File.Delete(tmpFile)
                File.Copy(_RecordingFileName, tmpFile, True)
                WaveEdit.EditWav(tmpFile, True)
            Else
                If String.IsNullOrEmpty(Me._RecordingFileName) Then
                    Log.General.WriteWarning("Unable to edit call recording file not found")
                Else
                    Log.General.WriteWarning("Unable to edit call recording file not found - {0}", Me._RecordingFileName)
                End If
            End If
        Catch ex As Exception
            Log.General.WriteError("EditLastCall - {0}", ex.ToString)
            VelroTo.Common.BBMessageBox.Show(ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#Region "Audiodevice event handlers"
    ''' <summary>
    ''' This event can arrive on an audio thread, so the flag is set at once and the label and
    ''' colour update is queued to the UI thread.
    ''' </summary>
    Private Sub _AudioDevice_AvailabiltyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _AudioDevice.AvailabiltyChanged
        _Available = _AudioDevice.Available
        Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf UpdateAvailability))
    End Sub
    ''' <summary>
    ''' Unlike the event handler this checks InvokeRequired, so a UI-thread caller updates at once.
    ''' </summary>
    Public Sub SetAvailabilty(ByVal value As Boolean)
        _Available = value
        If Me.InvokeRequired = True Then
            Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf UpdateAvailability))
        Else
            UpdateAvailability()
        End If
    End Sub
    ''' <summary>
    ''' The not-registered text shows on the idle label when unavailable; State = State then
    ''' reapplies the idle or unavailable colour.
    ''' </summary>
    Private Sub UpdateAvailability()
        If _Available Then
            Me.LabelIdle.Text = ""
        Else
            Me.LabelIdle.Text = My.Resources.DeviceNotRegistered
        End If
        State = State
    End Sub

    ''' <summary>
    ''' Dialing from the audio hardware is handed to the virtual device using the default codec of
    ''' the audio control.
    ''' </summary>
    Private Sub _AudioDevice_Dial(ByVal sender As Object, ByVal e As DialEventArgs) Handles _AudioDevice.Dial
        _VirtualDevice.Dial(e.Number, Globals.AudioControl.DefaultCodec)
    End Sub
    ''' <summary>
    ''' A hangup from the audio device drops the matching session asynchronously through the virtual
    ''' device.
    ''' </summary>
    Private Sub _AudioDevice_HangUp(ByVal sender As Object, ByVal e As SessionEventArgs) Handles _AudioDevice.HangUp
        _VirtualDevice.DropCallAsync(e.SessionGuid)
    End Sub

    ''' <summary>
    ''' A new local audio endpoint triggers a re-invite so the remote side sends audio to the new
    ''' endpoint.
    ''' </summary>
    Private Sub _AudioDevice_LocalAudioEndpointChanged(ByVal sender As Object, ByVal e As PhoneBOX.Audio.EndPointChangedEventArgs) Handles _AudioDevice.LocalAudioEndpointChanged
        _VirtualDevice.ReinviteAsync(e.NewEndPoint)
    End Sub
    ''' <summary>
    ''' Recordings announced by the virtual device take the same path as the audio device's own,
    ''' with the audio event args unwrapped.
    ''' </summary>
    Private Sub _VirtualDevice_CallRecordingAvailable(ByVal sender As Object, ByVal e As CallRecordingEventArgs) Handles _VirtualDevice.CallRecordingAvailable
        _AudioDevice_RecordingAvailable(sender, e.AudioRecordingEventArgs)
    End Sub
    ''' <summary>
    ''' The CallRecordingEventArgs built here carry Guid.Empty as the first value plus the recording
    ''' and device GUIDs. Only a call that did not come from the audio device records the file path
    ''' and updates the UI.
    ''' </summary>
    Private Sub _AudioDevice_RecordingAvailable(ByVal sender As Object, ByVal e As PhoneBOX.Audio.RecordingAvailableEventArgs) Handles _AudioDevice.RecordingAvailable
        ' On the master the device's own recording goes out through the virtual device (database, buddies) and comes back here.
        If sender Is _AudioDevice Then _VirtualDevice.CallRecordingAvailableClient(New CallRecordingEventArgs(Guid.Empty, e.RecordingGuid, _VirtualDevice.GUID, e)) : Return
        Try
            ' Recordings are named after their GUID with a .pcm extension in the audio folder; for
            ' example GUID g becomes "g.pcm" there.
            _RecordingFileName = Path.Combine(Globals.AudioFolder, String.Format("{0}.pcm", e.RecordingGuid))

            RaiseEvent RecordingAvailableChange(Me, e)
            ' Queued to the UI thread because this event can come from an audio or network thread.
            Me.BeginInvoke(New UpdateEditIconDelegate(AddressOf Me.UpdateEditIcon))

        Catch ex As InvalidOperationException
            ' BeginInvoke throws InvalidOperationException when the control has no window handle,
            ' for example before it is shown or after disposal; the path has already been stored
            ' by then.
            Log.General.WriteWarning("_AudioDevice_RecordingAvailableChange - {0}", ex.Message)
        End Try

    End Sub

    Private _RecordingFileName As String
    ''' <summary>
    ''' The edit icon appears only while idle and only after a recording path has been set.
    ''' </summary>
    Private Sub UpdateEditIcon()
        Try
            Me.PictureBoxEditWav.Visible = (_CallDetailsVisible = False AndAlso Not String.IsNullOrEmpty(Me._RecordingFileName))
            ' On an XScreen buddy the icon starts disabled with a greyed image;
            ' OnCallRecordingDownloaded enables it once the virtual device reports the download.
            If Globals.IsBuddy And Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour Then
                PictureBoxEditWav.Enabled = False
                PictureBoxEditWav.Image = My.Resources.oszillographb_w
            End If
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The audio device belongs to this control: it is disposed with it and the field cleared so
    ''' later handlers see Nothing.
    ''' </summary>
    Private Sub VisualDevice_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If _AudioDevice IsNot Nothing Then
            _AudioDevice.Dispose()
            _AudioDevice = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Queues the icon enabling onto the UI thread, as the download notice can come from another
    ''' thread.
    ''' </summary>
    Private Sub _VirtualDevice_CallRecordingDownloaded() Handles _VirtualDevice.CallRecordingDownloaded
        Me.BeginInvoke(New MethodInvoker(AddressOf Me.OnCallRecordingDownloaded))
    End Sub

    Private Sub OnCallRecordingDownloaded()
        PictureBoxEditWav.Enabled = True
        PictureBoxEditWav.Image = My.Resources.oszillograph
    End Sub

    ''' <summary>
    ''' Either way the conference icon is redrawn on the UI thread to match the virtual device's
    ''' ConferenceMode.
    ''' </summary>
    Private Sub _VirtualDevice_ConferenceModeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _VirtualDevice.ConferenceModeChanged
        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.UpdateConferenceIcon))
        Else
            UpdateConferenceIcon()
        End If
    End Sub

    ''' <summary>
    ''' Only failed dials are passed to the audio device; successful results need nothing here.
    ''' </summary>
    Private Sub _VirtualDevice_DialResult(ByVal sender As Object, ByVal e As DialFailedEventArgs) Handles _VirtualDevice.DialResult
        If _AudioDevice IsNot Nothing AndAlso Not e.Success Then
            _AudioDevice.DialFailed(e)
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the state on the UI thread so the active colour follows the fader change.
    ''' </summary>
    Private Sub _VirtualDevice_FaderStateChanged(ByVal sender As Object, ByVal e As FaderStateChangedEventArgs) Handles _VirtualDevice.FaderStateChanged
        Me.BeginInvoke(New MethodInvoker(AddressOf Me.FaderStateChanged))
    End Sub
    Private Sub FaderStateChanged()
        State = State
    End Sub

    ''' <summary>
    ''' A cached invoker, so property changes for each call refresh the labels without building a
    ''' delegate each time.
    ''' </summary>
    Private _UpdateCallLabels As MethodInvoker = New MethodInvoker(AddressOf UpdateCallLabels)
    Public Sub _VirtualDevice_PhonecallPropertyChanged(ByVal sender As Object, ByVal e As CallLogEventArgs) Handles _VirtualDevice.PhonecallPropertyChanged
        If Me.InvokeRequired Then
            Me.BeginInvoke(_UpdateCallLabels)
        Else
            _UpdateCallLabels.Invoke()
        End If
    End Sub


    ''' <summary>
    ''' The session is looked up at event time on the raising thread and passed to SessionAdded by
    ''' value, which then runs on the UI thread.
    ''' </summary>
    Public Sub _VirtualDevice_SessionAdded(ByVal sender As Object, ByVal e As SessionAddedEventArgs) Handles _VirtualDevice.SessionAdded
        If Me.InvokeRequired Then
            Me.BeginInvoke(_SessionAdded, New Object() {_VirtualDevice.PhonecallSessions(e.CallGuid)})
        Else
            _SessionAdded.Invoke(_VirtualDevice.PhonecallSessions(e.CallGuid))
        End If
    End Sub
    ''' <summary>
    ''' Audio starts only if the session is still present when the event is handled. The layout
    ''' refresh is queued whether or not it is found, and because BeginInvoke calls run in order,
    ''' audio starts before the layout changes.
    ''' </summary>
    Public Sub _VirtualDevice_SessionEstablished(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs) Handles _VirtualDevice.SessionEstablished
        Dim ps As PhonecallSession = Nothing
        If _VirtualDevice.PhonecallSessions.TryGetValue(e.SessionGuid, ps) Then
            Log.General.WriteLine("{0} - Starting audio - established", Me.ToString)
            Me.BeginInvoke(_StartAudio, New Object() {ps})
        End If
        'refresh the lines, no longer want to filter
        Me.BeginInvoke(New MethodInvoker(AddressOf ToggleCallDetailVisiblity))
    End Sub

    ''' <summary>
    ''' A changed remote SDP restarts audio on this device's stream by stopping and starting it with
    ''' the current session; handsets keep their audio running and only log the re-invite.
    ''' </summary>
    Private Sub _VirtualDevice_SessionRemoteSDPBodyChanged(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs) Handles _VirtualDevice.SessionRemoteSDPBodyChanged
        If _AudioDevice IsNot Nothing AndAlso _AudioDevice.HasCall(e.SessionGuid) Then
            If Not (TypeOf (Me._AudioDevice) Is AudioDeviceHandset) Then
                _AudioDevice.StopAudio(e.SessionGuid)
                _AudioDevice.StartAudio(_VirtualDevice.PhonecallSessions(e.SessionGuid))
            Else
                Log.General.WriteLine("Ignoring reinvite for handset")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Audio is stopped at once on the raising thread, under SyncRoot, and the level meter is
    ''' cleared. Only the state and label update is queued to the UI thread.
    ''' </summary>
    Public Sub _VirtualDevice_SessionRemoved(ByVal sender As Object, ByVal e As PhonecallSessionGuidEventArgs) Handles _VirtualDevice.SessionRemoved
        SyncLock SyncRoot
            Try
                If Not _AudioDevice Is Nothing Then
                    Log.General.WriteVerbose("{0} - StopAudio {1}", Me.ToString, e.SessionGuid)

                    _AudioDevice.StopAudio(e.SessionGuid)
                    SyncLock Me._WaveOutLevelsLock
                        Me._WaveOutLevels.Clear()
                        Me.PictureBoxLevel.Invalidate()
                    End SyncLock
                End If
            Catch ex As Exception
                Log.General.WriteError(ex.ToString)
            End Try
        End SyncLock
        ' The removed session's GUID is passed along, but SessionRemoved works from the remaining
        ' session count.
        Me.BeginInvoke(_SessionRemoved, New Object() {e.SessionGuid})
    End Sub

    ''' <summary>
    ''' With more than one session the device is conferenced; a single session is active if already
    ''' established and ringing if not. Established sessions start audio now; others tell the audio
    ''' device that the call is ringing.
    ''' </summary>
    Private Sub SessionAdded(ByVal session As PhonecallSession)
        Try
            ' Monitor locks can be taken again by the same thread, so the nested SyncLock in
            ' StartAudio does not block here.
            SyncLock SyncRoot
                UpdateCallLabels()
                ToggleCallDetailVisiblity()

                If _VirtualDevice.PhonecallSessions.Count > 1 Then
                    Me.State = DeviceState.conferenced
                Else
                    If session.Established Then
                        Me.State = DeviceState.active
                    Else
                        Me.State = DeviceState.ringing
                    End If
                End If
                ' StartAudio sets the state again, which gives the same result as above for a
                ' single session.
                If session.Established Then
                    Log.General.WriteLine("{0} - Starting audio (established already)", Me.ToString)
                    StartAudio(session)
                Else
                    If _AudioDevice IsNot Nothing Then
                        _AudioDevice.CallRinging(session)
                    End If
                End If
                Me.Refresh()
            End SyncLock
        Catch ex As Exception
            Log.General.WriteError("VisualDevice.SessionAdded - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The state comes from what remains: no sessions is idle, one is active or ringing depending
    ''' on whether it is established, and more is conferenced. Labels and layout follow.
    ''' </summary>
    Private Sub SessionRemoved(ByVal phonecallGuid As System.Guid)
        Try
            Log.General.WriteLine("{0} - sessionRemoved {1}", Me.ToString, phonecallGuid)
            SyncLock SyncRoot
                If Me._VirtualDevice.PhonecallSessions.Count = 0 Then
                    Me.State = DeviceState.idle
                ElseIf Me._VirtualDevice.PhonecallSessions.Count = 1 Then
                    If Me.VirtualDevice.FirstSession.Established Then
                        Me.State = DeviceState.active
                    Else
                        Me.State = DeviceState.ringing
                    End If
                Else
                    Me.State = DeviceState.conferenced
                End If
                UpdateCallLabels()
                ToggleCallDetailVisiblity()
            End SyncLock
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub
#End Region

#Region "IDragSource implementation"
    ''' <summary>
    ''' A drag can start only while at least one call is on the device.
    ''' </summary>
    Private Function CanDrag() As Boolean Implements IDragSource.CanDrag
        Return _VirtualDevice.PhonecallSessions.Count > 0
    End Function
    ''' <summary>
    ''' Nothing is needed after a drop; the target performs the transfer.
    ''' </summary>
    Private Sub DragComplete(ByVal dropEffect As System.Windows.Forms.DragDropEffects) Implements IDragSource.DragComplete

    End Sub
    ''' <summary>
    ''' The payload holds this device and the session under the pointer, which is Nothing when
    ''' several calls exist and the drag did not start on a call label; GetDragEffect then refuses
    ''' it.
    ''' </summary>
    Private Function GetDragData(ByVal source As Object) As Object Implements IDragSource.GetDragData
        Return New CallOnDevice(_VirtualDevice, GetPhoneCall(source))
    End Function

#End Region

#Region "A call has been transferred to another line on a device"
    Private Delegate Sub TransferCallSpecialDelegate(ByVal transferCallInfo As TransferCallInfo)
    ''' <summary>
    ''' Puts the line on hold on the target device, then waits, switches the active device, waits
    ''' again and raises the line click, and finally records the target as the line's active device.
    ''' The two 200 ms pauses run on the UI thread, since DragDropped queues this through
    ''' BeginInvoke.
    ''' </summary>
    Public Sub TransferCallSpecial(ByVal lineDeviceInfo As TransferCallInfo)
        'hold the target device line.
        lineDeviceInfo.TargetDevice.CallProvider.HoldLine(lineDeviceInfo.Line.GUID)

        ' The pause lets the hold settle before the active device is changed.
        Thread.Sleep(200)
        RaiseEvent ChangeActiveDevice(Me, New DeviceEventArgs(lineDeviceInfo.TargetDevice, Nothing, False))

        Thread.Sleep(200)

        RaiseEvent ClickLineFromDevices(lineDeviceInfo.Line, EventArgs.Empty)
        ' The line is looked up by GUID in this device's call provider and given the target
        ' device's GUID as its active device.
        _VirtualDevice.CallProvider.Lines(lineDeviceInfo.Line.GUID).ActiveDevice = lineDeviceInfo.TargetDevice.GUID

        ' Records whether this device is a handset on the line for later moves.
        lineDeviceInfo.Line.IsOnHandsetDevice = _VirtualDevice.Handset
    End Sub
#End Region

#Region "IDragTarget implementation"
    ''' <summary>
    ''' The drop effect chosen by GetDragEffect says what was dropped: Copy is a held line to take
    ''' back, Move is a line or call to transfer here, Scroll is a hangup or lock button, and All is
    ''' a number to dial. Free session space is checked again since it may have changed during the
    ''' hover.
    ''' </summary>
    Private Sub DragDropped(ByVal e As System.Windows.Forms.DragEventArgs) Implements IDragTarget.DragDropped
        Select Case e.Effect
            Case DragDropEffects.Copy
                'dropped a held line that would now like to be activated on this device
                Dim heldLine As VisualLine = e.Data.GetData(GetType(VisualLine))
                ' Or evaluates both comparisons; the line is unheld onto this device only from a
                ' held or held-screened state and only with a session slot free.
                If (heldLine.VirtualLineCachedState = VirtualLine.LineState.held Or _
                    heldLine.VirtualLineCachedState = VirtualLine.LineState.held_screened) AndAlso Not Me._VirtualDevice.HasMaxSessions Then
                    _VirtualDevice.UnholdAsync(heldLine.VirtualLine)
                End If
            ' Move covers both an active VisualLine and a call dragged from another device.
            Case DragDropEffects.Move

                If e.Data.GetDataPresent(GetType(VisualLine)) Then

                    Dim movedLine As VirtualLine = DirectCast(e.Data.GetData(GetType(VisualLine)), VisualLine).VirtualLine

                    If movedLine.HasControlableSession AndAlso Me.VirtualDevice.HasMaxSessions = False Then
                        ' XScreen buddies moving to or from a handset take the timed
                        ' hold-and-switch path instead of a direct transfer.
                        If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour And Globals.IsBuddy And (_VirtualDevice.Handset OrElse movedLine.IsOnHandsetDevice) Then
                            BeginInvoke(New TransferCallSpecialDelegate(AddressOf TransferCallSpecial), New Object() {New TransferCallInfo(movedLine, _VirtualDevice)})
                        Else
                            'dropped a call that would now like move to this device
                            _VirtualDevice.TransferAsync(movedLine)
                        End If
                    End If
                ElseIf e.Data.GetDataPresent(GetType(VisualDevice.CallOnDevice)) Then
                    Dim droppedCall As VisualDevice.CallOnDevice = e.Data.GetData(GetType(VisualDevice.CallOnDevice))

                    If droppedCall.Phonecall.Established AndAlso Me.VirtualDevice.HasMaxSessions = False Then
                        ' For a call dragged between devices, an owner index of 0 on either device
                        ' also sends XScreen buddies through the special path, after finding the
                        ' call's line in the source device's provider.
                        If Globals.ApplicationFlavour = IApplicationType.FunctionalityFlavour.XScreenFlavour And Globals.IsBuddy And (droppedCall.VirtualDevice.OwnerIndex = 0 OrElse _VirtualDevice.OwnerIndex = 0) Then
                            Dim line As VirtualLine = droppedCall.VirtualDevice.CallProvider.FindLine(droppedCall.Phonecall.PhonecallSessionGuid)
                            BeginInvoke(New TransferCallSpecialDelegate(AddressOf TransferCallSpecial), New Object() {New TransferCallInfo(line, _VirtualDevice)})
                        Else
                            _VirtualDevice.TransferAsync(droppedCall.Phonecall.PhonecallSessionGuid)
                        End If
                    End If
                End If
            ' Hangup and lock act only when exactly one call is present; with more the drop does
            ' nothing, since no call is picked out.
            Case DragDropEffects.Scroll
                If e.Data.GetDataPresent(GetType(ToolStripItem)) Then
                    Dim item As ToolStripItem = e.Data.GetData(GetType(ToolStripItem))

                    If Me._VirtualDevice.PhonecallSessions.Count = 1 Then
                        If TypeOf item Is ToolstripButtonHangup Then
                            Me._VirtualDevice.DropCallAsync(Me._VirtualDevice.FirstSession.PhonecallSessionGuid)
                        ElseIf TypeOf item Is ToolstripButtonLock Then
                            Me._VirtualDevice.LockCallAsync(Me._VirtualDevice.FirstSession.PhonecallSessionGuid)
                        End If
                    End If
                End If
            ' Call-log records and directory entries both dial their number with the default codec
            ' when a session slot is free.
            Case DragDropEffects.All
                If e.Data.GetDataPresent(GetType(PhonecallRecord)) Then
                    If Me._VirtualDevice.HasMaxSessions = False Then
                        Dim record As PhonecallRecord = DirectCast(e.Data.GetData(GetType(PhonecallRecord)), PhonecallRecord)
                        Me._VirtualDevice.Dial(record.Number, Globals.AudioControl.DefaultCodec)
                    End If
                ElseIf e.Data.GetDataPresent(GetType(ListViewItemDirectory)) Then
                    If Me._VirtualDevice.HasMaxSessions = False Then
                        Dim record As ListViewItemDirectory = DirectCast(e.Data.GetData(GetType(ListViewItemDirectory)), ListViewItemDirectory)
                        Me._VirtualDevice.Dial(record.Number, Globals.AudioControl.DefaultCodec)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Decides the drop effect from the data type and this device's state; every case that does not
    ''' match falls through to None.
    ''' </summary>
    Private Function GetDragEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects Implements IDragTarget.GetDragEffect
        If e.Data.GetDataPresent(GetType(VisualLine)) Then
            Dim line As VisualLine = e.Data.GetData(GetType(VisualLine))
            ' A line is accepted only if its session can be controlled and the device it is active
            ' on is controllable; otherwise the function falls through to None.
            If line.VirtualLine.HasControlableSession AndAlso Me._VirtualDevice.CallProvider.Devices(line.VirtualLine.ActiveDevice).VisualDevice.IsControllable Then
                If (line.VirtualLineCachedState = VirtualLine.LineState.held Or line.VirtualLineCachedState = VirtualLine.LineState.held_screened) AndAlso Me._VirtualDevice.HasMaxSessions = False Then
                    ' Example: a held line dragged over a device with a free slot gives Copy; the
                    ' same line while active gives Move; a full device gives None.
                    Return DragDropEffects.Copy
                ElseIf line.VirtualLineCachedState = VirtualLine.LineState.active AndAlso Me._VirtualDevice.HasMaxSessions = False Then
                    Return DragDropEffects.Move
                Else
                    Return DragDropEffects.None
                End If
            End If
        Else
            If e.Data.GetDataPresent(GetType(VisualDevice.CallOnDevice)) Then
                Dim draggedCall As VisualDevice.CallOnDevice = e.Data.GetData(GetType(VisualDevice.CallOnDevice))
                ' Dropping a call onto the device it is already on is refused.
                If Not draggedCall.VirtualDevice Is Me._VirtualDevice Then
                    If draggedCall.Phonecall IsNot Nothing AndAlso draggedCall.Phonecall.Established AndAlso Me._VirtualDevice.HasMaxSessions = False Then
                        Return DragDropEffects.Move
                    Else
                        Return DragDropEffects.None
                    End If
                Else
                    Return DragDropEffects.None
                End If
            ElseIf e.Data.GetDataPresent(GetType(ToolStripItem)) Then
                Dim item As ToolStripItem = e.Data.GetData(GetType(ToolStripItem))
                ' Hangup and lock buttons are accepted only while the device is not idle.
                If TypeOf item Is ToolstripButtonHangup OrElse TypeOf item Is ToolstripButtonLock Then
                    If Me.State <> DeviceState.idle Then
                        Return DragDropEffects.Scroll
                    End If
                End If
            ElseIf e.Data.GetDataPresent(GetType(PhonecallRecord)) Then
                If Me._VirtualDevice.HasMaxSessions = False Then
                    Return DragDropEffects.All
                End If
            ElseIf e.Data.GetDataPresent(GetType(ListViewItemDirectory)) Then
                If Me._VirtualDevice.HasMaxSessions = False Then
                    Return DragDropEffects.All
                End If
            End If
        End If
        Return DragDropEffects.None
    End Function
#End Region

    Private _DeviceName As String
    Public ReadOnly Property DeviceName() As String
        Get
            Return _DeviceName
        End Get
    End Property

#Region " Class CallOnDevice"
    ''' <summary>
    ''' Drag payload pairing a device with one of its sessions; the session may be Nothing.
    ''' </summary>
    Friend Class CallOnDevice
        Private _dragCursor As System.Windows.Forms.Cursor
        Public ReadOnly VirtualDevice As VirtualDevice
        Public ReadOnly Phonecall As PhonecallSession
        Public Sub New(ByVal device As VirtualDevice, ByVal phonecall As PhonecallSession)
            Me.VirtualDevice = device
            Me.Phonecall = phonecall
        End Sub

        ''' <summary>
        ''' Storage for the cursor used during the drag; nothing in this control reads it.
        ''' </summary>
        Public Property DragCursor() As System.Windows.Forms.Cursor
            Get
                Return _dragCursor
            End Get
            Set(ByVal Value As System.Windows.Forms.Cursor)
                _dragCursor = Value
            End Set
        End Property
    End Class

#End Region

    Private Delegate Sub UpdateEditIconDelegate()

#Region "ConferenceMode"
    ''' <summary>
    ''' Two images show whether the virtual device is in conference mode.
    ''' </summary>
    Private Sub UpdateConferenceIcon()
        If _VirtualDevice.ConferenceMode Then
            PictureBoxConference.Image = My.Resources.phone_conference_f01
        Else
            PictureBoxConference.Image = My.Resources.phone_conference_f02
        End If
    End Sub

    Private Sub PictureBoxConference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBoxConference.Click
        If _isControllable Then
            ' In VB the second = compares, so this stores the negation: ConferenceMode True gives
            ' True = False, which is False. Only controllable devices may toggle it.
            _VirtualDevice.ConferenceMode = _VirtualDevice.ConferenceMode = False
        End If
    End Sub

#End Region

    Public ReadOnly Property AudioDevice() As AudioDevice
        Get
            Return _AudioDevice
        End Get
    End Property

    Private _Available As Boolean
    Public ReadOnly Property Available() As Boolean
        Get
            Return _Available
        End Get
    End Property
#Region "Colour bar"
    Private Delegate Sub UpdateConfidenceLightDelegate(ByVal e As PhoneBOX.Audio.WaveLevelEventArgs)
    ''' <summary>
    ''' Turns the level colour red when the absolute sample level is above 2000 and black otherwise.
    ''' </summary>
    Private Sub UpdateConfidenceLight(ByVal e As PhoneBOX.Audio.WaveLevelEventArgs)
        If Math.Abs(e.Level) > 2000 Then
            PictureBoxLevel.BackColor = Color.Red
        Else
            PictureBoxLevel.BackColor = Color.Black
        End If
    End Sub

    Private WithEvents _AudioDevice As AudioDevice
    ''' <summary>
    ''' Holds the last ten absolute output levels; the meter draws the largest of them.
    ''' </summary>
    Private _WaveOutLevels As New Queue(Of Short)
    Private _WaveOutLevelsLock As New Object
    ''' <summary>
    ''' Runs on the audio thread, so it only records the level under the lock and invalidates the
    ''' meter for the UI thread to repaint.
    ''' </summary>
    Private Sub _AudioDevice_WaveOutLevel(ByVal sender As Object, ByVal e As PhoneBOX.Audio.WaveLevelEventArgs) Handles _AudioDevice.WaveOutLevel
        SyncLock _WaveOutLevelsLock

            ' Math.Abs throws OverflowException for Short.MinValue because its magnitude has no
            ' positive Short, so that one value is stored as Short.MaxValue.
            If e.Level = Short.MinValue Then
                _WaveOutLevels.Enqueue(Short.MaxValue)
            Else
                _WaveOutLevels.Enqueue(Math.Abs(e.Level))
            End If

            ' Trims from the oldest end, so the window always has at most ten entries.
            While _WaveOutLevels.Count > 10
                _WaveOutLevels.Dequeue()
            End While

            PictureBoxLevel.Invalidate()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Clears to black, then draws a bar from the bottom whose height follows the peak of the
    ''' recent levels on a logarithmic scale, coloured lime at the bottom to red at the top.
    ''' </summary>
    Private Sub PictureBoxLevel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBoxLevel.Paint

        Dim level As Short
        SyncLock _WaveOutLevelsLock
            ' ToArray takes a copy under the lock, so the scan does not race the audio thread's
            ' enqueue.
            For Each l As Short In _WaveOutLevels.ToArray
                If l > level Then level = l
            Next l
        End SyncLock

        e.Graphics.FillRectangle(Brushes.Black, e.ClipRectangle)

        ' Peaks of 50 or below leave the meter black.
        If level > 50 Then
            Using brush As New Drawing2D.LinearGradientBrush(New Point(e.ClipRectangle.Left, e.ClipRectangle.Bottom), New Point(e.ClipRectangle.Left, e.ClipRectangle.Top), Color.Lime, Color.Red)
                ' The scale is ten times log10 of the peak over 32767, shifted by 46 so full scale
                ' maps to 46. Example: peak 3277 gives about -10, plus 46 is 36, so percent is
                ' about 0.78.
                Dim db As Single = CSng(Math.Log10(level / 32767.0) * 10)
                db += 46

                Dim percent As Single = CSng(db / 46)

                ' At a height of 60 the 0.78 example gives a 47 pixel bar; peak 32767 fills the
                ' full height and peak 51 about 39 percent.
                Dim h As Integer = CInt(percent * e.ClipRectangle.Height)
                ' The bar's top is Height minus h, so it rises from the bottom edge of the clip
                ' area.
                Dim r As New Rectangle(e.ClipRectangle.Left, e.ClipRectangle.Height - h, e.ClipRectangle.Width, h)
                e.Graphics.FillRectangle(brush, r)
            End Using
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Plays the ringtone through this control's audio device when it is a media-suite device,
    ''' otherwise through the virtual device's audio device.
    ''' </summary>
    Private Sub StartRingingTone()
        Dim mediasuite As PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite = TryCast(_AudioDevice, PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite)
        If mediasuite Is Nothing Then mediasuite = TryCast(_VirtualDevice.AudioDevice, PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite)
        If mediasuite IsNot Nothing Then
            With mediasuite
                ' Without the ringtone file nothing plays and _Ringing stays False, so the next
                ' ringing State set tries again.
                If File.Exists(Globals.RingtoneWaveFile) Then
                    _Ringing = True
                    .WavePlayer.StartAudio(Globals.RingtoneWaveFile, True)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Uses the same device choice as StartRingingTone.
    ''' </summary>
    Private Sub StopRingingTone()
        Dim mediasuite As PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite = TryCast(_AudioDevice, PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite)
        If mediasuite Is Nothing Then mediasuite = TryCast(_VirtualDevice.AudioDevice, PhoneBOX.Audio.MediaSuite.AudioDeviceMediaSuite)
        If mediasuite IsNot Nothing Then
            With mediasuite
                ' The wave player is stopped, disposed and cleared, so a later ringtone goes
                ' through a WavePlayer value other than this disposed one.
                .WavePlayer.StopAudio()
                .WavePlayer.Dispose()
                .WavePlayer = Nothing
            End With
        End If
        ' Cleared even when no media-suite device was found, so the State setter does not keep
        ' calling this.
        _Ringing = False
    End Sub
End Class
