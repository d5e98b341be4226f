' A Windows Forms tile that shows one VirtualLine: its number or an alert icon, caller name,
' location, point, status text, background colour and two timers. It also serves as a drag source
' and a drag target. The line raises its events possibly off the UI thread, so each handler
' marshals through a cached MethodInvoker to SessionAdded, UpdatePhoneCallVisuals, RefreshState or
' HideCallLabels. RefreshState picks colours and labels from _VirtualLineCachedState, which the
' StateChanged handler writes before it marshals. Mouse and drag events from every child control
' are forwarded to the tile itself, so the tile behaves as one surface. Drops do not act on the
' call; they raise Dial, DropCall or LockCall for the host to handle.
Imports System.Threading
Imports VelroTo.Common
Imports VelroTo.Common.Settings
Imports PhoneBOX.Audio
Imports VelroTo.SIP
Imports PhoneBOX.Audio.MediaSuite.Analysis

Public Class VisualLine
    Inherits UserControl
    Implements IDragSource, IDragTarget

    Public Shared ReadOnly XScreenColour As Color = Color.FromArgb(255, 57, 86, 138)
    ''' <summary>
    ''' Background for an idle priority line when the XScreen flavour is running; RefreshState
    ''' applies it.
    ''' </summary>
    Public Shared ReadOnly XScreenPriorityColour As Color = Color.FromArgb(255, 7, 36, 88)
    Public Shared ReadOnly UsedElseWhereColour As Color = Color.MediumSlateBlue
    ''' <summary>
    ''' These two are Shared but not ReadOnly, so a change affects every VisualLine the next time
    ''' its RefreshState runs.
    ''' </summary>
    Public Shared IdleColour As Color = Color.Gainsboro
    Public Shared UnavailableColour As Color = Color.DimGray

    ''' <summary>
    ''' Each delegate is built once per control and reused by the VirtualLine event handlers for
    ''' BeginInvoke or a direct Invoke.
    ''' </summary>
    Private _SessionAdded As New MethodInvoker(AddressOf SessionAdded)
    Private _UpdateIdleText As New MethodInvoker(AddressOf UpdateIdleText)
    Private _UpdatePhonecallVisuals As New MethodInvoker(AddressOf UpdatePhoneCallVisuals)
    Private _RefreshState As New MethodInvoker(AddressOf RefreshState)
    Private _HideCallLabels As New MethodInvoker(AddressOf HideCallLabels)

    ''' <summary>
    ''' Incoming ringing reads the RingingInColour property; outgoing reads _RingingOutColour
    ''' directly, and that field has no public setter.
    ''' </summary>
    Private _RingingInColour As Color = Color.DeepSkyBlue
    Private _RingingOutColour As Color = Color.DeepSkyBlue
    ''' <summary>
    ''' Start of the whole call, taken from the line's offset. Hiding the call labels resets it to
    ''' Nothing (DateTime.MinValue), which stops UpdateTime from writing the timers.
    ''' </summary>
    Private _SessionStartTime As DateTime
    ''' <summary>
    ''' Moment of the last state change or session start; it is the base of the first timer and is
    ''' exposed through SessionStateChangeTime.
    ''' </summary>
    Private _SessionStateChangeTime As DateTime

    ''' <summary>
    ''' Starting at MinValue keeps RecentlyClicked False until the first real click.
    ''' </summary>
    Private _clickTime As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Written by SessionAdded and by the StateChanged handler, which can run on the event's own
    ''' thread. It is read by RefreshState, CanDrag and GetDragEffect.
    ''' </summary>
    Private _VirtualLineCachedState As VirtualLine.LineState = VirtualLine.LineState.idle

    Public Event Clicked As EventHandler(Of MouseEventArgs)
    Public Event VisualChanged As EventHandler
    Public Event DropCall As EventHandler(Of PhonecallSessionGuidEventArgs)
    Public Event LockCall As EventHandler(Of PhonecallSessionGuidEventArgs)
    Public Event Dial As EventHandler(Of DialEventArgs)
    Public Event LineActive As EventHandler(Of EventArgs)


    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to this line's events as soon as the field
    ''' is assigned in the constructor.
    ''' </summary>
    Private WithEvents _VirtualLine As VirtualLine
    Private _dragCursor As Cursor

    Public Property DragCursor() As Cursor
        Get
            Return _dragCursor
        End Get
        Set(ByVal value As Cursor)
            _dragCursor = value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent must run first, because the sizing, the label setup and
    ''' HandleMouseEvents all need the designer's child controls to exist.
    ''' </summary>
    Public Sub New(ByVal line As VirtualLine)
        InitializeComponent()

        Try
            ' With no setting, the defaults "490" and "60" give Size(490, 60). Non-numeric text
            ' makes Convert throw; the catch logs it and the designer size stays.
            Dim width As String = IniFile.GetIniSetting(SettingsInifile, "layout", "LineWidth", "490")
            Dim height As String = IniFile.GetIniSetting(SettingsInifile, "layout", "LineHeight", "60")
            Me.Size = New Size(Convert.ToInt32(width), Convert.ToInt32(height))
        Catch
            Log.General.WriteError("Error setting line width - W{0}, H{1}", Me.Width, Me.Height)
        End Try

        ' The lock badge goes at half the width and 1/2.5 of the height of the number label, for
        ' example (30, 20) for a 60x50 label. RefreshState later reparents it into that label, so
        ' these coordinates are relative to it.
        LabelLocked.Location = New Point(Convert.ToInt32(LabelLinenumber.Width / 2), Convert.ToInt32(LabelLinenumber.Height / 2.5))

        _VirtualLine = line

        LabelLinenumber.Text = _VirtualLine.LineNumber
        LabelIdle.Text = _VirtualLine.IdleText
        LabelIdle.BringToFront()

        ' The state is cached from the line before RefreshState, so the first paint already
        ' matches the line rather than the idle default.
        HandleMouseEvents(Me.Controls)
        ToggleCallDetailVisiblity(False)
        _VirtualLineCachedState = line.State
        RefreshState()

        ' Drag handling is registered last, after the child forwarding is in place, so drags that
        ' start on any child reach these handlers.
        DragSourceHandler.Handle(Me)
        DragTargetHandler.Handle(Me)
    End Sub

    Public ReadOnly Property VirtualLine() As VirtualLine
        Get
            Return _VirtualLine
        End Get
    End Property

    ''' <summary>
    ''' Walks every descendant recursively. Controls added after construction are not wired. The
    ''' event args are passed on unchanged, so mouse positions stay in the child's coordinates.
    ''' </summary>
    Private Sub HandleMouseEvents(ByVal controls As Control.ControlCollection)
        For Each ctl As Control In controls
            AddHandler ctl.MouseClick, AddressOf Ctl_MouseClick
            AddHandler ctl.DragDrop, AddressOf Ctl_DragDrop
            AddHandler ctl.DragEnter, AddressOf Ctl_DragEnter
            AddHandler ctl.DragLeave, AddressOf Ctl_DragLeave
            AddHandler ctl.DragOver, AddressOf Ctl_DragOver
            AddHandler ctl.GiveFeedback, AddressOf Ctl_GiveFeedback
            AddHandler ctl.MouseDown, AddressOf Ctl_MouseDown
            AddHandler ctl.MouseMove, AddressOf Ctl_MouseMove
            AddHandler ctl.MouseUp, AddressOf Ctl_MouseUp
            HandleMouseEvents(ctl.Controls)
        Next
    End Sub

    ''' <summary>
    ''' Forwards the child's event through this control's On method, so anything subscribed to the
    ''' tile sees events from any child.
    ''' </summary>
    Private Sub Ctl_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
        Me.OnGiveFeedback(e)
    End Sub

    Private Sub Ctl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.OnMouseDown(e)
    End Sub

    Private Sub Ctl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.OnMouseMove(e)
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

    Private Sub Ctl_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnDragLeave(e)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It shows the detail labels, sets both timer bases and takes the
    ''' line's current state into the cache, then blanks the time label until UpdateTime next writes
    ''' it.
    ''' </summary>
    Private Sub SessionAdded()
        ToggleCallDetailVisiblity(True)
        _SessionStartTime = _VirtualLine.GetSessionStartTimeOffset(Now)
        _SessionStateChangeTime = Now
        _VirtualLineCachedState = _VirtualLine.State
        Try
            SuspendLayout()
            LabelTime.Text = ""
            UpdatePhoneCallVisuals()
        Finally
            ResumeLayout()
        End Try
        ' The synthetic click runs on a thread-pool thread, so Clicked subscribers get it off the
        ' UI thread.
        If AutoAnswer Then
            ThreadPool.QueueUserWorkItem(AddressOf DoAutoAnswer)
        End If
    End Sub

    Private Sub DoAutoAnswer(ByVal state As Object)
        ' Mimics a single left click at (0, 0) with no wheel delta.
        RaiseEvent Clicked(Me, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
    End Sub

    ''' <summary>
    ''' When Name is empty, the name label shows the number and the location label shows Location.
    ''' Otherwise the name label shows Name, and the location label shows Location, or Number when
    ''' Location is empty.
    ''' </summary>
    Private Sub UpdatePhoneCallVisuals()
        Try
            If _VirtualLine.PhonecallSession IsNot Nothing Then
                If String.IsNullOrEmpty(_VirtualLine.PhonecallSession.Phonecall.Name) Then
                    LabelName.Text = _VirtualLine.PhonecallSession.Phonecall.Number
                    LabelLocation.Text = _VirtualLine.PhonecallSession.Phonecall.Location
                Else
                    LabelName.Text = _VirtualLine.PhonecallSession.Phonecall.Name
                    If String.IsNullOrEmpty(_VirtualLine.PhonecallSession.Phonecall.Location) Then
                        LabelLocation.Text = _VirtualLine.PhonecallSession.Phonecall.Number
                    Else
                        LabelLocation.Text = _VirtualLine.PhonecallSession.Phonecall.Location
                    End If
                End If
                LabelPoint.Text = _VirtualLine.PhonecallSession.Phonecall.Point
                If String.IsNullOrEmpty(_VirtualLine.PhonecallSession.Phonecall.Category) Then
                    ' Without a category, the alert level picks the icon. An unknown level throws;
                    ' the catch logs it and VisualChanged is not raised.
                    Select Case _VirtualLine.PhonecallSession.Phonecall.AlertLevel
                        Case PhonecallRecord.AlertType.None
                            LabelLinenumber.Image = Nothing
                            LabelLinenumber.Text = _VirtualLine.LineNumber
                        Case PhonecallRecord.AlertType.Warning
                            LabelLinenumber.Image = My.Resources.warning48
                            LabelLinenumber.Text = ""
                        Case PhonecallRecord.AlertType.Banned
                            LabelLinenumber.Image = My.Resources.forbidden48
                            LabelLinenumber.Text = ""
                        Case Else
                            Throw New NotSupportedException
                    End Select
                Else
                    ' A category is looked up by name as a resource. A missing one gives Nothing,
                    ' so no image. A non-Bitmap resource fails the DirectCast and is logged by the
                    ' catch.
                    Dim res As Object = ResourceManager.GetObject(_VirtualLine.PhonecallSession.Phonecall.Category)
                    LabelLinenumber.Image = DirectCast(res, Bitmap)
                    LabelLinenumber.Text = ""
                End If
            End If
            ' Raised even when the line has no session.
            OnVisualChanged()
        Catch ex As Exception
            Log.General.WriteError("UpdatePhoneCallVisuals - {0}", ex.ToString)
        End Try
    End Sub

    Private Sub HideCallLabels()
        ToggleCallDetailVisiblity(False)
    End Sub

    ''' <summary>
    ''' Hiding also clears the start time, which stops the timers, and clears the icon. RefreshState
    ''' only writes the line number while the image is Nothing, so the number returns after a call.
    ''' </summary>
    Private Sub ToggleCallDetailVisiblity(ByVal visible As Boolean)
        Try
            SuspendLayout()
            If Not visible Then
                _SessionStartTime = Nothing
            End If
            LabelName.Visible = visible
            LabelLocation.Visible = visible
            LabelStatus.Visible = visible
            LabelPoint.Visible = visible
            LabelTime.Visible = visible
            ' IIf returns Object, and the result is converted back to BorderStyle on assignment.
            LabelLinenumber.BorderStyle = IIf(visible, BorderStyle.FixedSingle, BorderStyle.None)
            LabelIdle.Visible = Not visible
            If Not visible Then
                LabelLinenumber.Image = Nothing
            End If
        Finally
            ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' The click time is recorded only after every Clicked handler returns. If a handler throws,
    ''' the catch skips the assignment and RecentlyClicked stays unchanged.
    ''' </summary>
    Private Sub Ctl_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            RaiseEvent Clicked(Me, e)
            _clickTime = DateTime.Now
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Sets colour, number, status and lock badge from the cached state. An unavailable line gets
    ''' only the grey background: its labels and timers are left as they were.
    ''' </summary>
    Private Sub RefreshState()
        Try
            SuspendLayout()

            If _VirtualLine.Available Then

                ' A non-idle cached state with no session is stale, for example after the session
                ' was removed, so it is treated as idle.
                If Not _VirtualLineCachedState = VirtualLine.LineState.idle AndAlso _VirtualLine.PhonecallSession Is Nothing Then
                    _VirtualLineCachedState = VirtualLine.LineState.idle
                End If

                Select Case _VirtualLineCachedState
                    Case VirtualLine.LineState.idle
                        ' Connecting, registered and noRegister count as usable. Any other
                        ' provider status shows grey. A flavour other than XScreen or Solo leaves
                        ' the colour unchanged.
                        Select Case _VirtualLine.ProviderStatus
                            Case Service.SipStatus.connecting, Service.SipStatus.registered, Service.SipStatus.noRegister
                                Select Case ApplicationFlavour
                                    Case IApplicationType.FunctionalityFlavour.XScreenFlavour
                                        If _VirtualLine.IsPriorityLine Then
                                            Me.BackColor = XScreenPriorityColour
                                        Else
                                            Me.BackColor = IdleColour
                                        End If
                                    Case IApplicationType.FunctionalityFlavour.SoloFlavour
                                        Me.BackColor = IdleColour
                                End Select
                            Case Else
                                Me.BackColor = UnavailableColour
                        End Select
                        ' The number text is only written while no alert or category image fills
                        ' the label.
                        If LabelLinenumber.Image Is Nothing Then
                            If _VirtualLine.AcceptCalls Then
                                LabelLinenumber.Text = _VirtualLine.LineNumber
                            Else
                                LabelLinenumber.Text = My.Resources.LineClosed
                            End If
                        End If
                        LabelStatus.Text = ""
                        LabelLocked.Visible = False
                    Case VirtualLine.LineState.ringing
                        ' Received marks an incoming call. Like the other session-dependent
                        ' branches, this assumes PhonecallSession is set, which the stale-state
                        ' check above supports.
                        If _VirtualLine.PhonecallSession.Received Then
                            Me.BackColor = RingingInColour
                        Else
                            Me.BackColor = _RingingOutColour
                        End If
                        LabelStatus.Text = My.Resources.LineStatusRinging
                        LabelLocked.Visible = False
                    Case VirtualLine.LineState.active, VirtualLine.LineState.active_locked
                        ' LineActive is raised each time RefreshState runs in an active state, not
                        ' only on the change into it.
                        RaiseEvent LineActive(Me, Nothing)
                        Me.BackColor = _VirtualLine.LocalActiveColour
                        LabelStatus.Text = My.Resources.LineStatusActive
                        If LabelLinenumber.Image Is Nothing Then
                            If _VirtualLine.AcceptCalls Then
                                LabelLinenumber.Text = _VirtualLine.LineNumber
                                If _VirtualLineCachedState = VirtualLine.LineState.active Then
                                    LabelLocked.Visible = False
                                Else
                                    ' Only active_locked reaches here. Reparenting puts the badge
                                    ' on top of the number label, using the position set in the
                                    ' constructor.
                                    LabelLocked.Visible = True
                                    LabelLocked.Parent = LabelLinenumber
                                    LabelLocked.BringToFront()
                                End If
                            Else
                                LabelLinenumber.Text = My.Resources.LineClosed
                            End If
                        Else
                            If _VirtualLineCachedState = VirtualLine.LineState.active Then
                                LabelLocked.Visible = False
                            Else
                                LabelLocked.Visible = True
                                LabelLocked.Parent = LabelLinenumber
                                LabelLocked.BringToFront()
                            End If
                        End If
                    Case VirtualLine.LineState.held, VirtualLine.LineState.held_screened
                        ' The call's Screened flag picks the colour and text, whether the state is
                        ' held or held_screened.
                        If _VirtualLine.PhonecallSession.Phonecall.Screened Then
                            Me.BackColor = Color.MediumOrchid
                            LabelStatus.Text = My.Resources.LineStatusScreened
                        Else
                            Me.BackColor = Color.Chartreuse
                            LabelStatus.Text = My.Resources.LineStatusHeld
                        End If
                        If LabelLinenumber.Image Is Nothing Then
                            LabelLinenumber.Text = _VirtualLine.LineNumber.ToString
                        End If
                        LabelLocked.Visible = False
                    Case Else
                        ' Any other state is shown in orange with the enum name as its status.
                        Me.BackColor = Color.Orange
                        LabelStatus.Text = _VirtualLineCachedState.ToString
                        LabelLocked.Visible = False
                End Select

                ' The timers are refreshed only for an available line.
                UpdateTime()
            Else
                Me.BackColor = UnavailableColour
            End If
        Finally
            ResumeLayout()
        End Try


        ' Raised after layout resumes, in both the available and the unavailable case.
        OnVisualChanged()
    End Sub

    Private Sub OnVisualChanged()
        RaiseEvent VisualChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Example: a state change 75 s ago and a session start 3725 s ago give "1:15 / 62:05". Minutes
    ''' are not wrapped into hours, and the text only advances when this is called again.
    ''' </summary>
    Sub UpdateTime()
        If (_SessionStartTime <> DateTime.MinValue) Then
            Dim overall As TimeSpan = Now - _SessionStartTime
            Dim time As TimeSpan = Now - _SessionStateChangeTime
            LabelTime.Text = String.Format("{0}:{1:00} / {2}:{3:00}", Math.Floor(time.TotalMinutes), time.Seconds, Math.Floor(overall.TotalMinutes), overall.Seconds)
        End If
    End Sub

    ''' <summary>
    ''' When already on the UI thread, the work runs inline; otherwise it is queued with BeginInvoke
    ''' and this handler returns at once.
    ''' </summary>
    Private Sub _VirtualLine_AcceptCallChanged(ByVal sender As Object, ByVal e As AcceptCallsChangedEventArgs) Handles _VirtualLine.AcceptCallChanged
        If InvokeRequired Then
            Me.BeginInvoke(_UpdateIdleText)
        Else
            _UpdateIdleText.Invoke()
        End If
    End Sub

    Public Sub _VirtualLine_ProviderStatusChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _VirtualLine.ProviderStatusChanged
        If InvokeRequired Then
            Me.BeginInvoke(_UpdateIdleText)
        Else
            _UpdateIdleText.Invoke()
        End If
    End Sub

    Public Sub _VirtualLine_PhoneCallVisualsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _VirtualLine.PhoneCallVisualsChanged
        If InvokeRequired Then
            Me.BeginInvoke(_UpdatePhonecallVisuals)
        Else
            _UpdatePhonecallVisuals.Invoke()
        End If
    End Sub

    Public Sub _VirtualLine_SessionAdded(ByVal sender As Object, ByVal e As LineEventArgs) Handles _VirtualLine.SessionAdded
        If InvokeRequired Then
            Me.BeginInvoke(_SessionAdded)
        Else
            _SessionAdded.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Always queued, even on the UI thread, so the labels hide after the current handler returns.
    ''' BeginInvoke needs the control's handle to exist.
    ''' </summary>
    Public Sub _VirtualLine_SessionRemoving(ByVal sender As Object, ByVal e As EventArgs) Handles _VirtualLine.SessionRemoving
        Me.BeginInvoke(_HideCallLabels)
    End Sub

    ''' <summary>
    ''' The cache and timestamp are written on the raising thread before marshalling. Queued
    ''' refreshes therefore all paint the newest state, even when several changes arrive before the
    ''' UI thread runs.
    ''' </summary>
    Public Sub _VirtualLine_StateChanged(ByVal sender As Object, ByVal e As VirtualLineStateChangeEventArgs) Handles _VirtualLine.StateChanged
        _VirtualLineCachedState = e.NewState
        _SessionStateChangeTime = Now
        If InvokeRequired Then
            Me.BeginInvoke(_RefreshState)
        Else
            _RefreshState.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' RefreshState follows because the closed or open line text and the idle colour can also
    ''' depend on the accept-calls and provider status that trigger this.
    ''' </summary>
    Private Sub UpdateIdleText()
        LabelIdle.Text = _VirtualLine.IdleText
        RefreshState()
    End Sub

    Public Property RingingInColour() As Color
        Get
            Return _RingingInColour
        End Get
        Set(ByVal value As Color)
            _RingingInColour = value

            ' A new colour is repainted at once only while the line is ringing; in other states it
            ' is used on the next ringing refresh.
            If _VirtualLineCachedState = VirtualLine.LineState.ringing Then
                Me.RefreshState()
            End If

        End Set
    End Property

    Public ReadOnly Property VirtualLineCachedState() As VirtualLine.LineState
        Get
            Return _VirtualLineCachedState
        End Get
    End Property

    ''' <summary>
    ''' Example: 14 s after a click it returns True; at exactly 15 s the comparison is strict, so it
    ''' returns False.
    ''' </summary>
    Public Function RecentlyClicked() As Boolean
        Return DateTime.Now - _clickTime < TimeSpan.FromSeconds(15)
    End Function

    Public ReadOnly Property SessionStateChangeTime() As DateTime
        Get
            Return Me._SessionStateChangeTime
        End Get
    End Property

    ''' <summary>
    ''' Dragging is allowed only in active, active_locked, held, held_screened and ringing states;
    ''' idle and any other state refuse.
    ''' </summary>
    Public Function CanDrag() As Boolean Implements IDragSource.CanDrag
        If VirtualLineCachedState <> VirtualLine.LineState.active AndAlso _
            VirtualLineCachedState <> VirtualLine.LineState.held AndAlso _
            VirtualLineCachedState <> VirtualLine.LineState.held_screened AndAlso _
            VirtualLineCachedState <> VirtualLine.LineState.ringing AndAlso _
            VirtualLineCachedState <> VirtualLine.LineState.active_locked Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The source takes no action when a drag ends; anything that follows comes from the target's
    ''' events.
    ''' </summary>
    Public Sub DragComplete(ByVal dropEffect As System.Windows.Forms.DragDropEffects) Implements IDragSource.DragComplete
    End Sub

    ''' <summary>
    ''' The dragged payload is this control itself, so a target can reach its VirtualLine and cached
    ''' state.
    ''' </summary>
    Public Function GetDragData(ByVal sender As Object) As Object Implements IDragSource.GetDragData
        Return Me
    End Function

#Region "Events"
    ''' <summary>
    ''' The effect chosen in GetDragEffect encodes the kind of drop: Scroll for hang-up or lock
    ''' toolbar buttons, All for dialable records. Conditions are checked again because the line may
    ''' have changed during the drag.
    ''' </summary>
    Private Sub IDragTarget_DragDropped(ByVal e As System.Windows.Forms.DragEventArgs) Implements IDragTarget.DragDropped
        Select Case e.Effect
            Case DragDropEffects.Scroll
                If e.Data.GetDataPresent(GetType(ToolStripItem)) = True Then
                    Dim tsi As ToolStripItem = DirectCast(e.Data.GetData(GetType(ToolStripItem)), ToolStripItem)
                    ' Without a controllable session, hang-up and lock drops are ignored.
                    If _VirtualLine.HasControlableSession Then
                        If TypeOf tsi Is ToolstripButtonHangup Then
                            RaiseEvent DropCall(Me, New PhonecallSessionGuidEventArgs(_VirtualLine.PhonecallSession.PhonecallSessionGuid))
                        ElseIf TypeOf tsi Is ToolstripButtonLock Then
                            RaiseEvent LockCall(Me, New PhonecallSessionGuidEventArgs(_VirtualLine.PhonecallSession.PhonecallSessionGuid))
                        End If
                    End If
                End If
            Case DragDropEffects.All
                ' A PhonecallRecord is checked before a directory item; both raise Dial only for
                ' an available line without a session.
                If e.Data.GetDataPresent(GetType(PhonecallRecord)) Then
                    If _VirtualLine.Available AndAlso Not _VirtualLine.HasSession Then
                        Dim rec As PhonecallRecord = e.Data.GetData(GetType(PhonecallRecord))
                        RaiseEvent Dial(Me, New DialEventArgs(rec.Number))
                    End If
                ElseIf e.Data.GetDataPresent(GetType(ListViewItemDirectory)) Then
                    If _VirtualLine.Available AndAlso Not _VirtualLine.HasSession Then
                        Dim dirOBJ As ListViewItemDirectory = e.Data.GetData(GetType(ListViewItemDirectory))
                        RaiseEvent Dial(Me, New DialEventArgs(dirOBJ.Number))
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' A ToolStripItem payload is decided first, so it never falls through to the record checks.
    ''' Hang-up or lock over a non-idle line gives Scroll, a record or directory item over a free
    ''' available line gives All, and anything else gives None.
    ''' </summary>
    Private Function IDragTarget_GetDragEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects Implements IDragTarget.GetDragEffect
        If e.Data.GetDataPresent(GetType(ToolStripItem)) Then
            If VirtualLineCachedState <> VirtualLine.LineState.idle Then
                Dim tsi As ToolStripItem = DirectCast(e.Data.GetData(GetType(ToolStripItem)), ToolStripItem)
                If TypeOf tsi Is ToolstripButtonHangup OrElse TypeOf tsi Is ToolstripButtonLock Then
                    Return DragDropEffects.Scroll
                End If
            End If
        ElseIf e.Data.GetDataPresent(GetType(PhonecallRecord)) Then
            If _VirtualLine.Available AndAlso Not _VirtualLine.HasSession Then
                Return DragDropEffects.All
            End If
        ElseIf e.Data.GetDataPresent(GetType(ListViewItemDirectory)) Then
            If _VirtualLine.Available AndAlso Not _VirtualLine.HasSession Then
                Return DragDropEffects.All
            End If
        End If
        Return DragDropEffects.None
    End Function

#End Region


End Class
