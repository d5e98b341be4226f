' Presents an NX studio phone system's director position as a handset device for the call
' provider. The constructor connects to the NX and blocks until attachment settles. The show-list
' and director-list events run SelectNxShow and SelectNxDirector on the owner form's thread. These
' handlers, or the attached event, record an AttachmentState and signal _Attached. After that, NX
' line-state events drive ProcessLineState, which tracks which line is on the handset and, through
' HandsetOccupied and StateChanged, attaches or releases that line's call sessions. Call-provider
' requests such as dial, answer, drop and park become button presses posted to the director node.
Imports System.Net
Imports System.Runtime.Serialization
Imports VelroTo.Common
Imports PhoneBOX.Audio
Imports XScreen.Core
Imports XScreen.Core.Data
Imports VelroTo.Common.Settings.IniFile


<Serializable()> _
Public Class VirtualDeviceBuddyHandsetNx
    Inherits VirtualDevice
    Implements IDisposable

#Region "Enums"

    ''' <summary>
    ''' Outcome of the attachment handshake, set by the NX event handlers before they signal
    ''' _Attached; the constructor turns Cancelled into OperationCanceledException and
    ''' NoAvailableHandset into InvalidOperationException.
    ''' </summary>
    Private Enum AttachmentState
        Success
        Cancelled
        NoAvailableHandset
    End Enum

#End Region

#Region "Member Variables"

    <NonSerialized()> Private WithEvents _Nx As Nx
    ''' <summary>
    ''' Auto-reset, so each Set releases one WaitOne in the constructor; handlers write
    ''' _AttachSuccess before calling Set so the constructor reads the outcome after waking.
    ''' </summary>
    <NonSerialized()> Private _Attached As New Threading.AutoResetEvent(False)
    <NonSerialized()> Private _AttachSuccess As AttachmentState
    <NonSerialized()> Private _Owner As Form
    ''' <summary>
    ''' Show name taken from the call provider's specific parameter; SelectNxShow looks it up in the
    ''' NX show list.
    ''' </summary>
    <NonSerialized()> Private _Show As String
    <NonSerialized()> WithEvents _CallProvider As CallProviderClient

    <NonSerialized()> Private _HandsetOccupied As Boolean
    ''' <summary>
    ''' NX-side index of the line currently on the handset or speaker, -1 when none; the matching
    ''' VirtualLine number is this value plus one.
    ''' </summary>
    <NonSerialized()> Private _HandsetLine As Integer = -1
    ''' <summary>
    ''' Virtual lines keyed by their one-based LineNumber, filled by the call provider's LineAdded
    ''' event and emptied by LinesCleared.
    ''' </summary>
    <NonSerialized()> Private _Lines As New Dictionary(Of Integer, VirtualLine)
    ''' <summary>
    ''' Line whose session StateChanged attached to this device; Nothing while the handset is free.
    ''' </summary>
    <NonSerialized()> Private _CurrentLine As VirtualLine

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised when the NX reports a delay-dump or recording change, with bOn carrying the new
    ''' state.
    ''' </summary>
    Public Event ButtonStateChanged(ByVal buttonType As NxDirectorButtonType, ByVal bOn As Boolean)

#End Region

#Region "Methods and Functions"

    ''' <summary>
    ''' The attachment handlers use _Owner.Invoke while this constructor blocks in WaitOne with no
    ''' timeout, so the owner form's thread has to keep pumping messages for construction to finish.
    ''' </summary>
    Public Sub New(ByVal activeColour As Color, ByVal ownerGuid As Guid, ByVal ownerIndex As Integer, ByVal displayPrefix As String, ByVal owner As Form, ByVal callProvider As CallProviderClient)
        MyBase.New(activeColour, ownerGuid, ownerIndex, displayPrefix, 1, DeviceTypes.VirtualHandset)
        _Owner = owner

        _Show = CStr(callProvider.ProviderSpecificParameter)

        _CallProvider = callProvider

        LocalCommands = True

        'need to wait around for the settings to be cached
        While CoreDataProvider.CoreClientDataConnection Is Nothing
        End While

        ' Address, user and password are read from the xscreen section of the core client
        ' settings; the user defaults to user.
        Dim nxIp As String = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "address", "")
        Dim nxUser As String = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "user", "user")
        Dim nxPass As String = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "password", "")

        If String.IsNullOrEmpty(nxIp) Then Throw New ApplicationException(String.Format("The address of the NX must be specified in {0} - [nx] address=?", SettingsInifile))
        Dim ip As IPAddress = Nothing
        ' Only a literal IP address is accepted; a host name fails TryParse and throws before any
        ' connection attempt.
        If Not IPAddress.TryParse(nxIp, ip) Then Throw New ApplicationException("The NX IP address could not be parsed")

        Dim failCount As Integer = 0

        ' Up to five attempts, one second apart. After the fifth failure _Nx is Nothing and
        ' InvalidOperationException goes to the caller, which goes on without the handset as when
        ' none is available.
        While failCount < 5
            Try
                _Nx = New Nx(ip, nxUser, nxPass)
                'will only return when connected
                _Nx.GetShows()
                ' WaitOne without a timeout returns only after a handler calls Set, so this blocks
                ' until show and director selection or the attached event settles the outcome.
                If Not _Attached.WaitOne() Then Throw New ApplicationException("Failed to attach to NX")
                If _AttachSuccess = AttachmentState.Cancelled Then
                    If _Nx IsNot Nothing Then _Nx.Dispose()
                    Throw New OperationCanceledException
                End If
                If _AttachSuccess = AttachmentState.NoAvailableHandset Then
                    If _Nx IsNot Nothing Then _Nx.Dispose()
                    Throw New InvalidOperationException
                End If
                Exit While
            Catch opCancelled As OperationCanceledException
                Log.General.WriteLine("User clicked cancel at the buddy desktop director selection screen - exiting")
                Throw New OperationCanceledException
            Catch invalidOp As InvalidOperationException
                Log.General.WriteLine("No handsets available to select - exiting")
                Throw New InvalidOperationException
            Catch ex As Exception
                Log.General.WriteError("Unable to connect to the NX at {0} - {1}", nxIp, ex.Message)
                ' The half-built connection is disposed and cleared, so the check after the loop
                ' sees Nothing if every attempt fails.
                If _Nx IsNot Nothing Then _Nx.Dispose()
                _Nx = Nothing
                failCount += 1
                Threading.Thread.Sleep(1000)
            Finally
                ' Runs on every pass, including failures and the rethrown cases, so Handset is
                ' already True whichever way the constructor exits.
                Handset = True
            End Try
        End While

        If _Nx Is Nothing Then Throw New InvalidOperationException(String.Format("Unable to connect to the NX at {0}", nxIp))

    End Sub

    ''' <summary>
    ''' Restores only base-class state; NonSerialized connection fields such as _Nx, _Owner and
    ''' _CallProvider stay Nothing, so NX commands need an instance built by the main constructor.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Private Sub _Nx_DelayDump(ByVal bOn As Boolean) Handles _Nx.DelayDump
        RaiseEvent ButtonStateChanged(NxDirectorButtonType.DelayDump, bOn)
    End Sub

    Private Sub _Nx_Recording(ByVal bOn As Boolean) Handles _Nx.Recording
        RaiseEvent ButtonStateChanged(NxDirectorButtonType.Recording, bOn)
    End Sub
#Region "Dial/Handset On Director Handling"

    ''' <summary>
    ''' The NxLine's Line holds the VirtualLine linked in _CallProvider_LineAdded, and that line's
    ''' details are pushed to the call provider.
    ''' </summary>
    Private Sub _Nx_SelectLine(ByVal line As NxLine) Handles _Nx.LineSelect
        _CallProvider.OnSwitchCallDetails(line.Line)
    End Sub

    Private _siezedLine As NxLine
    Private _keyPressQueue As New Queue(Of Char)

    ''' <summary>
    ''' Remembers the line the director seized for dialling, so that later key presses typed on the
    ''' director are written to it.
    ''' </summary>
    Private Sub _Nx_SiezeLine(ByVal line As NxLine) Handles _Nx.LineSieze
        System.Threading.Interlocked.Exchange(_siezedLine, line)
    End Sub

    ''' <summary>
    ''' Each key joins the queue and the whole queue becomes the line's number, so keys 5, 5, 1 give
    ''' "5", then "55", then "551". The queue keeps growing until ProcessLineState sees the seized
    ''' line leave the handset and speaker states and clears it.
    ''' </summary>
    Private Sub _Nx_KeyPressReceived(ByVal key As Char) Handles _Nx.DialKey
        'Add to the queue, so we can batch up the keys as the user enter them, rather than resending the complete number each time
        _keyPressQueue.Enqueue(key)

        If _siezedLine IsNot Nothing Then
            _siezedLine.Line.SetPhoneNumber(New String(_keyPressQueue.ToArray))
            _CallProvider.OnSwitchCallDetails(_siezedLine.Line)
        End If
    End Sub

    ''' <summary>
    ''' Request the CallProvider to place an outgoing call on this device.
    ''' </summary>
    Public Overrides Sub OnDialLine(ByVal line As VirtualLine, ByVal number As String, ByVal codec As CodecDefinition)
        ' The prefix is dialled only for numbers longer than dialprefixcharlength: with a limit of
        ' 4, 1234 goes out bare and 012345 gets the prefix. These setting reads sit outside the
        ' Try, so a non-numeric length or pause throws to the caller without a dial result.
        Dim success As Boolean = True
        Dim dialMod As String = CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "outbounddialprefix", String.Empty).Trim()
        Dim lengthMod As Integer = CInt(CoreDataProvider.CoreClientDataConnection.CoreClientData.GetIniSetting("xscreen", "dialprefixcharlength", "0"))
        Dim buttonPause As Integer = CInt(GetIniSetting(SettingsInifile, "xscreen", "postlinebuttonpause", Globals.POST_LINE_BUTTON_PAUSE))

        If number.Trim().Length <= lengthMod Then dialMod = String.Empty

        Try
            line.OnSetDialingCli(number)

            'Post the speaker Button to unhook the Handset, if value is zero already off hook, don't re-toggle it!
            If Not _Nx.Speaker Then
                _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
            Else
                ' With Speaker already set the button is posted twice, an even number of presses,
                ' so a toggling button ends in its current state instead of being switched off.
                _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
                _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
            End If

            _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 0)

            ' Waits postlinebuttonpause milliseconds between taking the line and sending the
            ' digits.
            Threading.Thread.Sleep(buttonPause)

            'Send the actual digits of the number entered by user
            For p As Integer = 0 To CStr(dialMod & number).Length - 1
                Dim indDigit As String = CStr(dialMod & number).Chars(p)
                ' Each character, prefix first, is posted as its character code, so "9" is sent as
                ' 57.
                _Nx.ProducerControl.PostDialKey(NX_NODEINDEX.DIRECTOR, Asc(indDigit))
            Next

        Catch ex As Exception
            ' Any failure while posting only marks the dial as unsuccessful; the exception is not
            ' rethrown.
            success = False
        Finally
            ' Runs whether or not posting succeeded: the provider's line is marked as held by this
            ' device and a dial result carrying success is raised either way.
            _CallProvider.Lines(line.GUID).ActiveDevice = GUID
            OnDialResult(New DialResultEventArgs(line.ActiveDevice, number, success, "", 0))
        End Try
    End Sub

    ''' <summary>
    ''' Request the VirtualHandset to drop the CurrentCall.
    ''' </summary>
    Protected Overrides Sub OnDropCall(ByVal phoneCallSession As Guid)
        ' The session argument is not used; a single drop press is posted to the director node.
        _Nx.ProducerControl.PostDropButton(NX_NODEINDEX.DIRECTOR, 0)
    End Sub

    Protected Overrides Sub OnAnswer(ByVal line As VirtualLine)
        TakeLineOnHandset(line)
    End Sub

    Protected Overrides Sub OnAnswerNext()
        MyBase.OnAnswerNext()
    End Sub

    Protected Overrides Sub OnUnhold(ByVal line As VirtualLine)
        TakeLineOnHandset(line)
    End Sub

    ''' <summary>
    ''' Shared by answer and unhold. It takes the handset with the same speaker-button logic as
    ''' OnDialLine, presses the line's button, and marks the line as on this handset device.
    ''' </summary>
    Private Sub TakeLineOnHandset(ByVal line As VirtualLine)
        'Post the speaker Button to unhook the Handset, if value is zero already off hook, don't re-toggle it!
        If Not _Nx.Speaker Then
            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
        Else
            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
            _Nx.ProducerControl.PostSpeakerButton(NX_NODEINDEX.DIRECTOR)
        End If

        'Then Post the Button to take the line
        _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 0)
        line.IsOnHandsetDevice = True
        line.ActiveDevice = GUID
    End Sub

#End Region

#Region "Nx Events"

    ''' <summary>
    ''' Final step of a successful attachment; releases the constructor's wait with Success.
    ''' </summary>
    Private Sub _Nx_Attached(ByVal sender As Object, ByVal e As EventArgs) Handles _Nx.AttachedSession0
        _AttachSuccess = AttachmentState.Success
        _Attached.Set()
    End Sub

    ''' <summary>
    ''' Ok We got the Director List  select the Director to attach to here.
    ''' </summary>
    Private Sub _Nx_DirectorListReceived(ByVal sender As Object, ByVal e As EventArgs) Handles _Nx.DirectorListReceived
        ' Invoke runs SelectNxDirector synchronously on the owner form's thread, where the
        ' director dialog must run, and blocks this event thread until it returns.
        _Owner.Invoke(New MethodInvoker(AddressOf SelectNxDirector))
    End Sub

    Private Sub _Nx_LineAdded(ByVal line As NxLine) Handles _Nx.LineAdded
    End Sub

    Private Sub _Nx_LineState(ByVal line As NxLine) Handles _Nx.LineState
        ProcessLineState(line)
    End Sub

    ''' <summary>
    ''' Fired when the shows are downloaded from the NX
    ''' </summary>
    Private Sub _Nx_ShowListReceived(ByVal sender As Object, ByVal e As EventArgs) Handles _Nx.ShowListReceived
        ' Marshals to the owner form's thread in the same way as the director-list handler.
        _Owner.Invoke(New MethodInvoker(AddressOf SelectNxShow))
    End Sub

    Private Sub _Nx_LineAnswered(ByVal line As NxLine) Handles _Nx.LineAnswered
        _CallProvider.OnSwitchCallDetails(line.Line)
    End Sub

#Region "Attachment"

    ''' <summary>
    ''' Shows maps show names to host names. A known show is connected without signalling _Attached,
    ''' which leaves the wait to later events. An unknown name ends attachment as Cancelled, so the
    ''' constructor throws OperationCanceledException.
    ''' </summary>
    Private Sub SelectNxShow()
        Dim hostName As String = Nothing
        If _Nx.Shows.TryGetValue(_Show, hostName) Then
            _Nx.ProducerControl.ConnectToShow(NX_NODEINDEX.DIRECTOR, _Show, "", hostName)
        Else
            _AttachSuccess = AttachmentState.Cancelled
            _Attached.Set()
        End If
    End Sub

    ''' <summary>
    ''' Connect to the NX Director
    ''' If there is a default director in the Core XScreen.ini see if it exists and use it.
    ''' Otherwise display list of directors to user to choose from
    ''' </summary>
    Private Sub SelectNxDirector()

        Dim result As DialogResult
        Dim defaultDirector As String
        ' Lists every director name plus a final NXTalent entry; picking that entry ends
        ' attachment as NoAvailableHandset.
        If _Nx.Directors.Count > 0 Then
            Using dirList As New DialogSelectList(My.Resources.XScreenSelectDirector, True, "defaultdirector", "promptdirector")
                For Each director As KeyValuePair(Of String, Boolean) In _Nx.Directors
                    dirList.ListBox1.Items.Add(director.Key)
                Next
                dirList.ListBox1.Items.Add(Core.My.Resources.NXTalent)
                dirList.ListBox1.SelectedIndex = 0
                dirList.ListBox1.Focus()
                dirList.Icon = Core.My.Resources.NxIcon
                dirList.ShowInTaskbar = True

                SplashScreen.SetProgress(My.Resources.XScreenSelectDirector)

                'Default to ok
                result = Windows.Forms.DialogResult.OK

                'Don't prompt if we have a valid default director
                defaultDirector = dirList.CheckForDefaultValue()
                ' The dialog is skipped only when prompting is off and the saved default names a
                ' director the NX reports. Otherwise the default is cleared and the user picks,
                ' starting with the first entry selected.
                If dirList.Prompt Or Not (Not String.IsNullOrEmpty(defaultDirector) AndAlso
                    _Nx.Directors.ContainsKey(defaultDirector)) Then
                    'clear out the default as it doesn't exist here
                    defaultDirector = String.Empty
                    BringToFront(dirList.Handle)
                    result = dirList.ShowDialog(_Owner)
                End If

                Select Case result
                    Case DialogResult.OK
                        ' An empty default means the dialog was shown, so the list selection is
                        ' used.
                        If String.IsNullOrEmpty(defaultDirector) OrElse Not _Nx.Directors.ContainsKey(defaultDirector) Then defaultDirector = CStr(dirList.ListBox1.SelectedItem)

                        If defaultDirector <> Core.My.Resources.NXTalent Then
                            DeviceName = defaultDirector
                            _Nx.ProducerControl.AttachToDirector(NX_NODEINDEX.DIRECTOR, DeviceName)

                            Dim mode As CallProvider.HandsetOperationMode
                            ' The Boolean stored with each director chooses between the
                            ' screen-aware and non-screen-aware manual answer modes.
                            If _Nx.Directors(DeviceName) Then
                                mode = CallProvider.HandsetOperationMode.ManualAnswerScreenAware
                            Else
                                mode = CallProvider.HandsetOperationMode.ManualAnswerNoScreenAware
                            End If

                            ' Only the NX-specific provider is told about the handset. _Attached
                            ' is not set here; the AttachedSession0 event sets it once the
                            ' director attach is reported.
                            If TypeOf _CallProvider Is CallProviderClientNx Then
                                CType(_CallProvider, CallProviderClientNx).HandsetDeviceAddedNx(defaultDirector, mode)
                            End If
                        Else
                            _AttachSuccess = AttachmentState.NoAvailableHandset
                            _Attached.Set()
                        End If
                    Case Else
                        ' Closing the dialog any way other than OK cancels the attachment.
                        _AttachSuccess = AttachmentState.Cancelled
                        _Attached.Set()
                End Select
            End Using
        Else
            ' With no directors there is nothing to attach, so attachment ends as
            ' NoAvailableHandset.
            _AttachSuccess = AttachmentState.NoAvailableHandset
            _Attached.Set()
        End If

    End Sub

#End Region

#End Region

#End Region

#Region "Nx Line Event Responses"

    Private Sub ProcessLineState(ByVal nxLine As NxLine)
        Try
            ' In non-screen-aware mode the current call's hold flag follows the NX column state:
            ' speaker sets it, and ready-next, ready-hold and every other state clear it.
            If _CallProvider.HandsetMode = CallProvider.HandsetOperationMode.ManualAnswerNoScreenAware AndAlso _CurrentLine IsNot Nothing Then
                If nxLine.ColumnState = NxLine.LineState.LINE_STATE_READY_NEXT Or nxLine.ColumnState = NxLine.LineState.LINE_STATE_READY_HOLD Then
                    'logically set the hold state
                    _CurrentLine.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(_CurrentLine.PhonecallSession.Phonecall.DbCallGuid, Guid.Empty, CallLogEventArgs.PropertyType.Hold, False))
                Else
                    _CurrentLine.PhonecallSession.Phonecall.OnPropertyChanged(New CallLogEventArgs(_CurrentLine.PhonecallSession.Phonecall.DbCallGuid, Guid.Empty, CallLogEventArgs.PropertyType.Hold, nxLine.ColumnState = NxLine.LineState.LINE_STATE_SPEAKER))
                End If
            End If
        Catch
            ' Errors are logged and swallowed so the handset tracking below still runs.
            Log.General.WriteError("{0} - Error setting Screen button state", Me.ToString)
        End Try
        Select Case nxLine.ColumnState
            ' Handset and speaker states, locked or not, mean the line is on the director. If
            ' another line held it, occupancy is first set False so StateChanged releases the old
            ' sessions, then True to attach the new line. A repeated state for the same line
            ' changes nothing.
            Case NxLine.LineState.LINE_STATE_HANDSET, NxLine.LineState.LINE_STATE_HANDSET_LOCKED, NxLine.LineState.LINE_STATE_SPEAKER, NxLine.LineState.LINE_STATE_SPEAKER_LOCKED
                If Me.HandsetOccupied Then
                    If _HandsetLine <> nxLine.LineNumber Then
                        Me.HandsetOccupied = False
                    End If
                End If
                _HandsetLine = nxLine.LineNumber
                Me.HandsetOccupied = True

            Case Else
                ' Leaving the handset ends dialling on a seized line, so its typed digits are
                ' discarded.
                If nxLine.Equals(_siezedLine) Then
                    _siezedLine = Nothing
                    _keyPressQueue.Clear()
                End If

                ' Only the line recorded as on the handset frees it; state changes on other lines
                ' leave occupancy alone.
                If _HandsetLine = nxLine.LineNumber Then
                    Me.HandsetOccupied = False
                    _HandsetLine = -1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' StateChanged runs only on a real change, so assigning the same value again does no work.
    ''' </summary>
    Private Property HandsetOccupied() As Boolean
        Set(ByVal value As Boolean)
            If _HandsetOccupied <> value Then
                _HandsetOccupied = value

                StateChanged()
            End If
        End Set
        Get
            Return _HandsetOccupied
        End Get
    End Property

#Region "CallProvider Event Handlers"

    Private Sub _CallProvider_LineAdded(ByVal sender As Object, ByVal e As LineEventArgs) Handles _CallProvider.LineAdded
        ' Dictionary.Add throws if the same line number arrives twice without a LinesCleared in
        ' between.
        _Lines.Add(e.VirtualLine.LineNumber, e.VirtualLine)
        AddHandler e.VirtualLine.SessionAdded, AddressOf VirtualLine_SessionAdded
        AddHandler e.VirtualLine.SessionRemoving, AddressOf VirtualLine_SessionRemoving

        'Setup the nx line object, for this virtual device to the virtual device line
        If _Nx.Lines.ContainsKey(e.VirtualLine.LineNumber - 1) Then
            _Nx.Lines(e.VirtualLine.LineNumber - 1).Line = e.VirtualLine
        End If
    End Sub

    Private Sub _CallProvider_LinesCleared(ByVal sender As Object, ByVal e As EventArgs) Handles _CallProvider.LinesCleared
        ' Handlers are removed before clearing so the old lines no longer call back into this
        ' device.
        For Each line As VirtualLine In _Lines.Values
            RemoveHandler line.SessionAdded, AddressOf VirtualLine_SessionAdded
            RemoveHandler line.SessionRemoving, AddressOf VirtualLine_SessionRemoving
        Next
        _Lines.Clear()
    End Sub

    Private Sub VirtualLine_SessionAdded(ByVal sender As Object, ByVal e As LineEventArgs)
        Dim line As VirtualLine = CType(sender, VirtualLine)

        ' A session that arrives on the handset line after the handset was taken is attached now,
        ' because StateChanged skips a line that has no session.
        If line.LineNumber = _HandsetLine + 1 Then
            StateChanged()
        End If
    End Sub

    Private Sub VirtualLine_SessionRemoving(ByVal sender As Object, ByVal e As EventArgs)
        Dim line As VirtualLine = CType(sender, VirtualLine)
        If line.LineNumber = _HandsetLine + 1 Then
        End If
    End Sub
#End Region

    Private Sub StateChanged()
        If Me.HandsetOccupied Then   'occupied
            'attach to handset line
            Dim line As VirtualLine = Nothing
            If _Lines.TryGetValue(_HandsetLine + 1, line) Then
                If (line.PhonecallSession IsNot Nothing) Then
                    line.SetOverrideActivecolour(ActiveColourCurrent, Me.GUID)
                    _CurrentLine = line
                    Me.AddSession(line, True, Nothing)
                End If
            End If
        Else    'free
            If _CurrentLine IsNot Nothing Then
                _CurrentLine.ClearOverrideActiveColour()
                _CurrentLine = Nothing
            End If
            ' Sessions are removed one at a time from the front until none remain.
            While Me.PhonecallSessions.Count > 0
                Me.RemoveSession(Me.FirstSession.GUID)
            End While
        End If
    End Sub

    Public Overrides Sub LocalPark()
        ' Parking posts a hold press on the director.
        _Nx.ProducerControl.PostHoldButton(NX_NODEINDEX.DIRECTOR, 0)
    End Sub

    Public Overrides Sub LocalDrop()
        _Nx.ProducerControl.PostDropButton(NX_NODEINDEX.DIRECTOR, 0)
    End Sub

    Public Overrides Sub LocalSendDTMF(ByVal key As Char, ByVal line As Integer)
        ' The line argument is not used; the key's character code is posted, so "#" sends 35.
        _Nx.ProducerControl.PostDialKey(NX_NODEINDEX.DIRECTOR, Convert.ToInt32(key))
    End Sub

    Public Sub Screencall(ByVal line As VirtualLine)
        _Nx.ProducerControl.PostLineButton(NX_NODEINDEX.DIRECTOR, line.LineNumber - 1, 1)    '1 : Sreen call request
    End Sub

    Public Sub PushDirectorButton(ByVal type As NxDirectorButtonType, ByVal btnDown As Boolean)
        Select Case type
            Case NxDirectorButtonType.NXNext
                _Nx.ProducerControl.PostNextButton(NX_NODEINDEX.DIRECTOR)
            Case NxDirectorButtonType.DelayDump
                ' In Visual Basic, CInt of a Boolean gives -1 for True and 0 for False, so the NX
                ' receives -1 for a pressed delay-dump button and 0 for a released one; types not
                ' listed here are ignored.
                _Nx.ProducerControl.PostDelayDumpButton(NX_NODEINDEX.DIRECTOR, CInt(btnDown))
            Case NxDirectorButtonType.Recording
                _Nx.ProducerControl.PostRecordButton(NX_NODEINDEX.DIRECTOR)
        End Select
    End Sub


#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the NX connection is released, and only when called through the public
                ' Dispose.
                If _Nx IsNot Nothing Then _Nx.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
