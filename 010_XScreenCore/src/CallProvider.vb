' Abstract base for a call provider. It keeps the provider's virtual lines and devices in
' dictionaries keyed by Guid, and it raises events that tell subscribers about line, device,
' directory and mode changes. Its public line operations (dial, answer, hold, unhold, transfer)
' look up the line and device objects, work out the audio endpoints, and then call the matching
' MustOverride member that a concrete provider supplies. The On* methods are the entry points that
' subclasses and other code call to raise these events.
Option Strict On

Imports VelroTo.Common

Public MustInherit Class CallProvider
    Implements IDisposable
    ''' <summary>
    ''' In a VB enum, a member with no value takes the previous member's value plus one. This gives
    ''' NotSet 0, Talent 1, Producer 2, ModeProducer 2, FreeAccess 3, Locking 4, and so on.
    ''' </summary>
    Enum HandsetOperationMode
        NotSet
        Talent
        Producer
        ''' <summary>
        ''' ModeProducer has the same value as Producer, so the two compare equal.
        ''' </summary>
        ModeProducer = Producer
        FreeAccess
        Locking
        ManualAnswerNoScreenAware
        ManualAnswerScreenAware
    End Enum
    ''' <summary>
    ''' This stays NotSet until SelectTalentOrProducerMode records the user's choice in _deviceMode.
    ''' </summary>
    Enum DeviceOperationMode
        NotSet
        Screener
        Producer
        FullControl
    End Enum

    Public Event ServerForcedDisconnect As EventHandler
    Public Event CallRecordingAvailable As EventHandler(Of CallRecordingEventArgs)
    Public Event StopVoipAudio As EventHandler
    Public Event StartVoipAudio As EventHandler(Of StartAudioEventArgs)
    Public Event AcceptCallsChanged As EventHandler(Of AcceptCallsChangedEventArgs)
    Public Event LineAdded As EventHandler(Of LineEventArgs)
    ''' <summary>
    ''' Unlike the other events, this one carries only the count and no sender.
    ''' </summary>
    Public Event LinesAdded(ByVal numLines As Integer)
    Public Event BuddyLinesAndDevicesComplete As EventHandler(Of EventArgs)
    Public Event BuddyRequestingLinesAndDevices As EventHandler(Of EventArgs)
    Public Event LinesCleared As EventHandler
    Public Event SwitchCallDetails As EventHandler
    Public Event ButtonStateChanged As EventHandler(Of ButtonStateChangedEventArgs)
    Public Event DeviceAdded As EventHandler(Of DeviceEventArgs)
    Public Event DeviceRemoved As EventHandler(Of DeviceEventArgs)
    Public Event CallLogEntry As EventHandler(Of CallLogEventArgs)
    Public Event DirectoryEntry As EventHandler(Of DirectoryEntryEventArgs)
    Public Event CallProviderDirectoryRefreshed As EventHandler
    Public Event ConferenceModeChanged As EventHandler(Of ConferenceModeEventArgs)
    Public Event ChatReceived As EventHandler(Of ChatEventArgs)
    Public Event SIPProviderAcceptCallsChanged As EventHandler(Of AcceptCallsChangedEventArgs)
    Public Event HandsetDeviceAdded(ByVal handsetName As String)
    Public Event XScreeModeSelected As EventHandler
    Public Event LicenseNameUpdated(ByVal licenseName As String)

    Protected _Lines As New Dictionary(Of Guid, VirtualLine)
    Protected _Devices As New Dictionary(Of Guid, VirtualDevice)
    Protected _DevicesByIndex As New Dictionary(Of Integer, VirtualDevice)
    Protected _deviceMode As DeviceOperationMode = DeviceOperationMode.NotSet
    Protected _handsetMode As HandsetOperationMode = HandsetOperationMode.NotSet

    ''' <summary>
    ''' These delegates are bound to MustOverride methods, so BeginInvoke runs the subclass override
    ''' on a thread-pool thread.
    ''' </summary>
    Private _HoldLineAsync As GuidDelegate = AddressOf HoldLine
    Private _DropCallAsync As GuidDelegate = AddressOf DropCall
    Private _LockCallAsync As GuidDelegate = AddressOf LockCall

    ''' <summary>
    ''' Directory cache for subclasses. It is Nothing until a subclass assigns it.
    ''' </summary>
    Protected _callProviderDirectory As List(Of CallProviderAddressBookEntry) = Nothing

    ''' <summary>
    ''' Picks one of three device modes from a list dialog. The dialog is shown only when the form
    ''' asks to prompt or has no stored default. In both cases the mode comes from the list's
    ''' selected item. The function returns False only when a shown dialog closes with something
    ''' other than OK.
    ''' </summary>
    Protected Function SelectTalentOrProducerMode(ByVal icon As Icon) As Boolean
        Using form As DialogSelectList = New DialogSelectList(My.Resources.Resources.SelectMode, True, "defaultmode", "promptmode")
            form.ListBox1.Items.Add(My.Resources.Resources.ModeFullControl)
            form.ListBox1.Items.Add(My.Resources.Resources.ModeProducer)
            form.ListBox1.Items.Add(My.Resources.Resources.ModeScreener)
            form.ListBox1.SelectedIndex = 0
            form.ListBox1.Focus()
            form.Icon = icon
            form.ShowInTaskbar = True
            Dim result As DialogResult = DialogResult.OK
            Dim Result1 As String = form.CheckForDefaultValue
            ' When the dialog is skipped, result keeps its initial value of OK, so the selection
            ' below is still read.
            If form.Prompt Or String.IsNullOrEmpty(Result1) = True Then
                Result1 = String.Empty
                BringToFront(form.Handle)
                result = form.ShowDialog
            End If
            If result = DialogResult.OK Then

                Result1 = form.ListBox1.SelectedItem.ToString
                ' Each case compares the item text with a localized resource string. Case Else
                ' takes FullControl and any text that matches neither of the other two strings.
                Select Case Result1
                    Case My.Resources.Resources.ModeScreener
                        _deviceMode = DeviceOperationMode.Screener
                    Case My.Resources.Resources.ModeProducer
                        _deviceMode = DeviceOperationMode.Producer
                    Case Else '  My.Resources.Resources.ModeFullControl
                        _deviceMode = DeviceOperationMode.FullControl
                End Select

                ' The event is raised after _deviceMode is set, so handlers that read DeviceMode
                ' see the new value.
                OnXScreenModeSelected()

            Else
                Return False
            End If
        End Using
        Return True
    End Function

    Private _DumpMode As Boolean
    Public Property DumpMode() As Boolean
      Get
        Return _DumpMode
      End Get
      Set(ByVal value As Boolean)
        _DumpMode = value
      End Set
    End Property

    Public ReadOnly Property DeviceMode() As DeviceOperationMode
        Get
            Return _deviceMode
        End Get
    End Property

    Public ReadOnly Property HandsetMode() As HandsetOperationMode
        Get
            Return _handsetMode
        End Get
    End Property

    ''' <summary>
    ''' Copies the AcceptCalls flag to every line whose ProviderName matches e.Provider, ignoring
    ''' case through ToUpper. This happens before the event is raised, so handlers see the updated
    ''' lines.
    ''' </summary>
    Public Sub OnAcceptCallsChanged(ByVal e As AcceptCallsChangedEventArgs)
        For Each line As VirtualLine In _Lines.Values
            If line.ProviderName.ToUpper = e.Provider.ToUpper Then
                line.AcceptCalls = e.AcceptCalls
            End If
        Next
        RaiseEvent AcceptCallsChanged(Me, e)
    End Sub

    Public Overridable Sub OnButtonStateChanged(ByVal e As ButtonStateChangedEventArgs)
        RaiseEvent ButtonStateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The line itself is passed as sender, not the provider.
    ''' </summary>
    Public Overridable Sub OnSwitchCallDetails(ByVal line As VirtualLine)
        RaiseEvent SwitchCallDetails(line, EventArgs.Empty)
    End Sub

    Public Overridable Sub OnLineAdded(ByVal e As LineEventArgs)
        RaiseEvent LineAdded(Me, e)
    End Sub

    Public Overridable Sub OnLinesAdded(ByVal numLines As Integer)
        ' Going over the licence limit only shows a warning, and the event still reports the full
        ' count. For example, with numLines 8 and MaxLines 6 the box is shown and LinesAdded(8) is
        ' still raised.
        If numLines > Licensing.MaxLines Then
            VelroTo.Common.BBMessageBox.Show(String.Format(My.Resources.Resources.LicensingMaxLinesExceeded, numLines, Licensing.MaxLines), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        RaiseEvent LinesAdded(numLines)
    End Sub

    Public Overridable Sub OnBuddyRequestingLinesAndDevices()
        RaiseEvent BuddyRequestingLinesAndDevices(Me, EventArgs.Empty)
    End Sub

    Public Overridable Sub OnBuddyLinesAndDevicesComplete()
        RaiseEvent BuddyLinesAndDevicesComplete(Me, EventArgs.Empty)
    End Sub

    Public Overridable Sub OnLinesCleared()
        RaiseEvent LinesCleared(Me, EventArgs.Empty)
    End Sub

    Public Overridable Sub OnDeviceAdded(ByVal e As DeviceEventArgs)
        RaiseEvent DeviceAdded(Me, e)
    End Sub

    Public Sub OnDeviceRemoved(ByVal e As DeviceEventArgs)
        RaiseEvent DeviceRemoved(Me, e)
    End Sub

    Public Sub OnCallLogEntry(ByVal e As CallLogEventArgs)
        RaiseEvent CallLogEntry(Me, e)
    End Sub

    Public Sub OnChatReceived(ByVal e As ChatEventArgs)
        RaiseEvent ChatReceived(Me, e)
    End Sub

#Region "async operations"
    Private Delegate Sub GuidDelegate(ByVal guid As Guid)
    Private Delegate Function GuidGuidRetBooleanDelegate(ByVal lineGuid As Guid, ByVal callGuid As Guid) As Boolean

    ''' <summary>
    ''' The dictionary lookups run outside the Try, so an unknown device or line Guid throws
    ''' KeyNotFoundException to the caller. Failures in GetAudioEndpoint or Dial are only logged, so
    ''' the caller gets no exception and DialResult may never be called.
    ''' </summary>
    Public Sub DialLine(ByVal deviceGuid As Guid, ByVal lineGuid As Guid, ByVal number As String, ByVal DialResult As DialResultDelegate, ByVal codec As PhoneBOX.Audio.CodecDefinition)
        Dim device As VirtualDevice = _Devices(deviceGuid)
        Dim line As VirtualLine = _Lines(lineGuid)
        Dim localAudioEndpoint As System.Net.IPEndPoint = Nothing
        Dim mappedAudioEndpoint As System.Net.IPEndPoint = Nothing
        Try
            ' Nothing is passed for the audio device, so the line chooses the endpoints without a
            ' target device.
            line.GetAudioEndpoint(Nothing, localAudioEndpoint, mappedAudioEndpoint)
            Dial(deviceGuid, lineGuid, number, localAudioEndpoint, mappedAudioEndpoint, DialResult, codec)
        Catch ex As Exception
            Log.General.WriteError("Dial - {0}", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' When audio is not local, the line supplies both endpoints. Otherwise the session's local
    ''' endpoint is reused and the mapped endpoint stays Nothing.
    ''' </summary>
    Public Sub UnHold(ByVal destinationDeviceGuid As Guid, ByVal lineGuid As Guid)
        Dim destinationDevice As VirtualDevice
        Dim line As VirtualLine
        Dim localAudioEndpoint As System.Net.IPEndPoint = Nothing
        Dim mappedAudioEndpoint As System.Net.IPEndPoint = Nothing

        line = _Lines(lineGuid)
        destinationDevice = _Devices(destinationDeviceGuid)
        If line.IsAudioLocal = False Then
            line.GetAudioEndpoint(Nothing, localAudioEndpoint, mappedAudioEndpoint)
        Else
            localAudioEndpoint = line.PhonecallSession.LocalAudioEndpoint
        End If
        ' The overload takes the line Guid first and then the device Guid, the reverse order of
        ' this method's parameters.
        UnHold(line.GUID, destinationDevice.GUID, localAudioEndpoint, mappedAudioEndpoint)

    End Sub

    ''' <summary>
    ''' Returns at once. The hold runs in the background and the caller gets no result.
    ''' </summary>
    Public Sub HoldLineAsync(ByVal lineGuid As Guid)
        _HoldLineAsync.BeginInvoke(lineGuid, Nothing, Nothing)
    End Sub

    Public Overridable Sub DropCallAsync(ByVal phonecallSessionGuid As Guid)
        _DropCallAsync.BeginInvoke(phonecallSessionGuid, Nothing, Nothing)
    End Sub

    Public Overridable Sub LockCallAsync(ByVal phonecallSessionGuid As Guid)
        _LockCallAsync.BeginInvoke(phonecallSessionGuid, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' callGuid is matched against phone call session Guids. If no line holds that session,
    ''' FindLine returns Nothing and reading line.GUID throws NullReferenceException.
    ''' </summary>
    Public Sub TransferDevice(ByVal destinationDeviceGuid As Guid, ByVal callGuid As Guid)
        Dim line As VirtualLine = FindLine(callGuid)
        TransferLine(destinationDeviceGuid, line.GUID)
    End Sub
    Public Sub TransferLine(ByVal destinationDeviceGuid As Guid, ByVal lineGuid As Guid)
        Dim destinationDevice As VirtualDevice
        Dim localAudioEndpoint As System.Net.IPEndPoint = Nothing
        Dim mappedAudioEndpoint As System.Net.IPEndPoint = Nothing
        Dim line As VirtualLine

        line = _Lines(lineGuid)
        destinationDevice = _Devices(destinationDeviceGuid)


        If line.IsAudioLocal = False Then
            ' Unlike Answer and UnHold, the destination device's audio device is passed here, so
            ' the endpoints are chosen for the device that will take the call.
            line.GetAudioEndpoint(destinationDevice.VisualDevice.AudioDevice, localAudioEndpoint, mappedAudioEndpoint)
        Else
            localAudioEndpoint = line.PhonecallSession.LocalAudioEndpoint
        End If

        Transfer(line.GUID, destinationDeviceGuid, localAudioEndpoint, mappedAudioEndpoint)
    End Sub

    Public Sub Answer(ByVal destinationDeviceGuid As Guid, ByVal lineGuid As Guid)
        Dim line As VirtualLine = Nothing
        ' A missing line is logged and the method returns without answering.
        If Lines.ContainsKey(lineGuid) Then
            line = Lines(lineGuid)
        Else
            Log.General.WriteWarning("{0} - Unable to Answer - cannot find line {1}", Me.ToString, lineGuid)
            Return
        End If
        ' A missing device is only logged, and execution still goes on to the abstract Answer with
        ' that Guid.
        If Devices.ContainsKey(destinationDeviceGuid) = False Then Log.General.WriteWarning("{0} - Unable to Answer - cannot find device {1}", Me.ToString, destinationDeviceGuid)
        Dim localAudioEndpoint As System.Net.IPEndPoint = Nothing
        Dim mappedAudioEndpoint As System.Net.IPEndPoint = Nothing
        If line.IsAudioLocal = False Then
            line.GetAudioEndpoint(Nothing, localAudioEndpoint, mappedAudioEndpoint)
        Else
            localAudioEndpoint = line.PhonecallSession.LocalAudioEndpoint
        End If
        Answer(line.GUID, destinationDeviceGuid, localAudioEndpoint, mappedAudioEndpoint)
    End Sub

    ''' <summary>
    ''' GetRingingLines is sorted by start time in ascending order, so index 0 is the call that has
    ''' waited longest. Nothing happens when no line is ringing.
    ''' </summary>
    Public Sub AnswerNext(ByVal destinationDeviceGuid As Guid)
        Dim lines As SortedList(Of DateTime, VirtualLine) = GetRingingLines()
        If lines.Count > 0 Then
            Dim line As VirtualLine = lines.Values(0)
            Answer(destinationDeviceGuid, line.GUID)
        End If
    End Sub

    ''' <summary>
    ''' Collects inbound calls (Received) that are ringing and not yet established, keyed by the
    ''' call's StartTime. Two such calls with the same StartTime make Add throw ArgumentException.
    ''' </summary>
    Protected Function GetRingingLines() As SortedList(Of DateTime, VirtualLine)
        Dim lines As New SortedList(Of DateTime, VirtualLine)
        For Each line As VirtualLine In _Lines.Values
            If line.HasSession = True Then
                Select Case line.State
                    Case VirtualLine.LineState.ringing
                        If line.PhonecallSession.Established = False AndAlso line.PhonecallSession.Received Then
                            lines.Add(line.PhonecallSession.Phonecall.StartTime, line)
                        End If
                End Select
            End If
        Next
        Return lines
    End Function


    ''' <summary>
    ''' Linear search that returns the first line with that number, or Nothing.
    ''' </summary>
    Protected Function GetLine(ByVal lineNumber As Integer) As VirtualLine
        For Each line As VirtualLine In _Lines.Values
            If line.LineNumber = lineNumber Then Return line
        Next
        Return Nothing
    End Function

    Public Function GetFreeDialLine() As VirtualLine
        Dim lines As SortedDictionary(Of Integer, VirtualLine) = New SortedDictionary(Of Integer, VirtualLine)
        Dim line As VirtualLine
        For Each line In _Lines.Values
            If line.DialPriority > 0 AndAlso line.PhonecallSession Is Nothing AndAlso line.Available Then
                lines.Add(100 * line.DialPriority - line.LineNumber, line)
            End If
        Next
        If lines.Count > 0 Then
            ' Only the first value in sorted order is returned.
            For Each line In lines.Values
                Return line
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a phone call session Guid to the line that holds it. It returns Nothing when no line
    ''' has that session.
    ''' </summary>
    Public Function FindLine(ByVal sessionGuid As Guid) As VirtualLine
        For Each line As VirtualLine In _Lines.Values
            If line.PhonecallSession IsNot Nothing Then
                If line.PhonecallSession.PhonecallSessionGuid = sessionGuid Then
                    Return line
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first line with no session whose LineNumber lies in the inclusive range
    ''' firstLine to lastLine. The order is the dictionary's enumeration order, not sorted by
    ''' LineNumber, and Descending reverses that order. With no lines, the array is empty and
    ''' Nothing is returned.
    ''' </summary>
    Protected Function GetFreeLine(ByVal direction As SortOrder, ByVal firstLine As Integer, ByVal lastLine As Integer) As VirtualLine
        ' Count - 1 is the upper bound, so an empty dictionary gives a zero-length array.
        Dim lines(_Lines.Count - 1) As VirtualLine
        _Lines.Values.CopyTo(lines, 0)
        If direction = SortOrder.Descending Then
            Array.Reverse(lines)
        End If
        For Each line As VirtualLine In lines
            If line.LineNumber >= firstLine AndAlso line.LineNumber <= lastLine Then
                If line.HasSession = False Then Return line
            End If
        Next
        Return Nothing
    End Function

#End Region


    Protected Overridable Sub OnXScreenModeSelected()
        RaiseEvent XScreeModeSelected(Me, EventArgs.Empty)
    End Sub

    Public Sub OnServerForcedDisconnect()
        RaiseEvent ServerForcedDisconnect(Me, EventArgs.Empty)
    End Sub

    Public Sub OnCallRecordingAvailable(ByVal e As CallRecordingEventArgs)
        RaiseEvent CallRecordingAvailable(Me, e)
    End Sub

    ''' <summary>
    ''' Empty overridable hooks. The base class does nothing for either call.
    ''' </summary>
    Public Overridable Sub OnStopVoipAudio(ByVal deviceGuid As Guid)
    End Sub
    Public Overridable Sub OnStartVoipAudio(ByVal deviceGuid As Guid, ByVal e As StartAudioEventArgs)
    End Sub

    ''' <summary>
    ''' Tries to free a device that limits its sessions. A device without a limit returns True at
    ''' once. With exactly one session, DumpMode drops the call, and otherwise the call's line is
    ''' put on hold unless it is locked, in which case the method returns False. It then waits for
    ''' the session count to reach zero.
    ''' </summary>
    Public Function EnsureDeviceAvailable(ByVal device As VirtualDevice) As Boolean
        If device.HasMaxSessions = False Then Return True
        If device.PhonecallSessions.Count = 1 Then
            If DumpMode = True Then
                DropCall(device.FirstSession.PhonecallSessionGuid)
            Else
                Dim line As VirtualLine
                line = FindLine(device.FirstSession.PhonecallSessionGuid)
                If line IsNot Nothing Then
                    ' A locked call is never moved aside, and the device is reported as
                    ' unavailable.
                    If line.State = VirtualLine.LineState.active_locked Then Return False
                    HoldLine(line.GUID)
                End If
            End If
            Dim waitForHoldStart As Date = Now
            ' Waits up to three seconds, and DoEvents keeps the message loop running during the
            ' wait. For example, if the hold clears the session after 1.2 seconds, the loop ends
            ' and the method returns True. If one session is still there after 3 seconds, it
            ' returns False.
            While Now - waitForHoldStart < TimeSpan.FromSeconds(3) AndAlso device.PhonecallSessions.Count > 0
                Application.DoEvents()
            End While
            Return device.PhonecallSessions.Count = 0
        ElseIf device.HasMaxSessions = True Then
            Return False
        Else
            Return True
        End If
    End Function




    ''' <summary>
    ''' The handset mode is stored before the event is raised, so handlers that read HandsetMode see
    ''' the new value.
    ''' </summary>
    Public Sub OnHandsetDeviceAdded(ByVal handsetName As String, ByVal handsetMode As HandsetOperationMode)
        _handsetMode = handsetMode
        RaiseEvent HandsetDeviceAdded(handsetName)
    End Sub

    Public Sub OnLicenseNameUpdated(ByVal licenseName As String)
        RaiseEvent LicenseNameUpdated(licenseName)
    End Sub

    ''' <summary>
    ''' An exception from a DirectoryEntry handler is logged and not passed on. Handlers after the
    ''' one that threw are not called.
    ''' </summary>
    Protected Sub OnDirectoryEntry(ByVal e As DirectoryEntryEventArgs)
        Try
            RaiseEvent DirectoryEntry(Me, e)
        Catch ex As Exception
            Log.General.WriteError(ex.ToString)
        End Try
    End Sub

    Protected Sub OnCallProviderDirectoryRefreshed()
        RaiseEvent CallProviderDirectoryRefreshed(Me, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Provider-specific operations that each concrete provider implements. Answer and UnHold take
    ''' the line Guid before the device Guid, and the wrappers above pass the endpoints that they
    ''' resolved.
    ''' </summary>
    Public MustOverride Sub Answer(ByVal line As Guid, ByVal device As Guid, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)
    Public MustOverride Sub Dial(ByVal deviceGuid As Guid, ByVal lineGuid As Guid, ByVal number As String, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint, ByVal DialResult As DialResultDelegate, ByVal codec As PhoneBOX.Audio.CodecDefinition)
    Public MustOverride Sub HoldLine(ByVal line As Guid)
    Public MustOverride Sub UnHold(ByVal line As Guid, ByVal device As Guid, ByVal localAudioEndpoint As System.Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)
    Public MustOverride Sub DropCall(ByVal phonecallSessionGuid As Guid)
    Public MustOverride Sub LockCall(ByVal phonecallSessionGuid As Guid)
    Public MustOverride Sub SendDTMF(ByVal key As Char, ByVal line As Integer, ByVal device As VirtualDevice)
    Public MustOverride Sub Chat(ByVal guid As Guid, ByVal sender As String, ByVal name As String, ByVal text As String)
    Public MustOverride Sub SetAcceptCalls(ByVal e As AcceptCallsChangedEventArgs)
    Public MustOverride Sub CallLogEntryChanged(ByVal callGuid As Guid, ByVal SendingBuddyGuid As Guid, ByVal propertyName As CallLogEventArgs.PropertyType, ByVal propertyValue As String)
    Public MustOverride Sub Transfer(ByVal sourceLineGuid As Guid, ByVal destinationDeviceGuid As Guid, ByVal localAudioEndpoint As Net.IPEndPoint, ByVal mappedAudioEndpoint As System.Net.IPEndPoint)
    Public MustOverride ReadOnly Property SoloGroup() As String
    Public MustOverride Sub DirectoryEntryChanged(ByVal e As DirectoryEntryEventArgs)
    Public MustOverride Sub MakeDemoCall(ByVal number As String)
    Public MustOverride Sub PurgeAudioRecordings()
    Public MustOverride Sub RequestAudio(ByVal recordingGuid As Guid, ByVal callGuid As Guid)
    Public MustOverride Function ScreenButtonVisible() As Boolean
    Public MustOverride Function CallProviderDirectoryEntries() As List(Of CallProviderAddressBookEntry)
    Public MustOverride Function CallProviderDirectoryName() As String
    Public MustOverride Function CallProviderLevels() As String()
    Public MustOverride Sub AddCallProviderDirectoryEntry(ByVal toAdd As CallProviderAddressBookEntry)
    Public MustOverride Sub UpdateCallProviderDirectoryEntry(ByVal toUpdate As CallProviderAddressBookEntry)
    Public MustOverride Sub DeleteCallProviderDirectoryEntry(ByVal toDelete As Integer)
    Public MustOverride ReadOnly Property DemoMode As Boolean

#Region "object properties"
    ''' <summary>
    ''' Callback that a provider calls with the outcome of a dial.
    ''' </summary>
    Public Delegate Sub DialResultDelegate(ByVal e As DialResultEventArgs)
    Public Delegate Function DialPasswordDelegate() As String

    Protected ReadOnly Property DialResult() As DialResultDelegate
        Get
            Return _DialResult
        End Get
    End Property
    Private _DialResult As DialResultDelegate

    ''' <summary>
    ''' Only subclasses can construct this class. The callback is kept for them through the
    ''' protected DialResult property.
    ''' </summary>
    Protected Sub New(ByVal dialResult As DialResultDelegate)
        _DialResult = dialResult
    End Sub
    ''' <summary>
    ''' Returns the class's own dictionary rather than a copy, so changes made by callers are seen
    ''' by every method here.
    ''' </summary>
    Public ReadOnly Property Lines() As Dictionary(Of Guid, VirtualLine)
        Get
            Return _Lines
        End Get
    End Property

    ''' <summary>
    ''' Returns the class's own device dictionary, which DialLine, UnHold and TransferLine index
    ''' directly.
    ''' </summary>
    Public ReadOnly Property Devices() As Dictionary(Of Guid, VirtualDevice)
        Get
            Return _Devices
        End Get
    End Property

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released here. The flag only records that Dispose has run.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
